' Declares the WCF service contract that a client proxy uses to ask an update service for update
' information, the newest version and the locations of update files. Each operation appears twice:
' once as a blocking method and once as a Task-returning method. Both forms carry the same Action
' and ReplyAction, so they send one SOAP message and the caller picks either one. Every call
' identifies its target by application name, component name, installed version as a string, and a
' customer Guid. The numbered variants add a minimum stage, and GetNewestVersionEx and
' GetNewestVersion2 also add a server name and a management string.
Imports System

Namespace UpdateService
    
    ''' <summary>
    ''' ConfigurationName is the contract name that a client endpoint in configuration must
    ''' reference to bind to this interface, so renaming the interface alone leaves configuration
    ''' matching on this string.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="UpdateService.IUpdateService")>  _
    Public Interface IUpdateService
        
        ''' <summary>
        ''' Returns an array of UpdateInfo entries for one component of one application, scoped to
        ''' the customer identified by the Guid.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetUpdateInfos", ReplyAction:="http://tempuri.org/IUpdateService/GetUpdateInfosResponse")>  _
        Function GetUpdateInfos(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As UpdateInfo()
        
        ''' <summary>
        ''' Task-returning form of GetUpdateInfos: the identical Action means awaiting it sends the
        ''' same request message, not a separate server operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetUpdateInfos", ReplyAction:="http://tempuri.org/IUpdateService/GetUpdateInfosResponse")>  _
        Function GetUpdateInfosAsync(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As System.Threading.Tasks.Task(Of UpdateInfo())
        
        ''' <summary>
        ''' Has its own Action, so on the wire it is a separate operation from GetUpdateInfos. The
        ''' parameter names become request element names, so renaming minimumStage would change the
        ''' message the service receives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetUpdateInfos2", ReplyAction:="http://tempuri.org/IUpdateService/GetUpdateInfos2Response")>  _
        Function GetUpdateInfos2(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal minimumStage As CynoDor.Contracts.Update.UpdateStage) As UpdateInfo()
        
        ''' <summary>
        ''' Task-returning form of GetUpdateInfos2, sharing its Action and reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetUpdateInfos2", ReplyAction:="http://tempuri.org/IUpdateService/GetUpdateInfos2Response")>  _
        Function GetUpdateInfos2Async(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal minimumStage As CynoDor.Contracts.Update.UpdateStage) As System.Threading.Tasks.Task(Of UpdateInfo())
        
        ''' <summary>
        ''' Returns a single VersionNumber rather than a list of update entries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetNewestVersion", ReplyAction:="http://tempuri.org/IUpdateService/GetNewestVersionResponse")>  _
        Function GetNewestVersion(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As VersionNumber
        
        ''' <summary>
        ''' Task-returning form of GetNewestVersion with the same request and reply message.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetNewestVersion", ReplyAction:="http://tempuri.org/IUpdateService/GetNewestVersionResponse")>  _
        Function GetNewestVersionAsync(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As System.Threading.Tasks.Task(Of VersionNumber)
        
        ''' <summary>
        ''' Sends the GetNewestVersion arguments plus servername and management strings under a
        ''' distinct Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetNewestVersionEx", ReplyAction:="http://tempuri.org/IUpdateService/GetNewestVersionExResponse")>  _
        Function GetNewestVersionEx(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal servername As String, ByVal management As String) As VersionNumber
        
        ''' <summary>
        ''' Task-returning form of GetNewestVersionEx.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetNewestVersionEx", ReplyAction:="http://tempuri.org/IUpdateService/GetNewestVersionExResponse")>  _
        Function GetNewestVersionExAsync(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal servername As String, ByVal management As String) As System.Threading.Tasks.Task(Of VersionNumber)
        
        ''' <summary>
        ''' Combines the Ex parameters with a minimum stage and returns VersionNumber2, the same
        ''' type that VersionGetterDelegate produces, instead of VersionNumber.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetNewestVersion2", ReplyAction:="http://tempuri.org/IUpdateService/GetNewestVersion2Response")>  _
        Function GetNewestVersion2(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal servername As String, ByVal management As String, ByVal minimumStage As CynoDor.Contracts.Update.UpdateStage) As VersionNumber2
        
        ''' <summary>
        ''' Task-returning form of GetNewestVersion2, resolving to VersionNumber2.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetNewestVersion2", ReplyAction:="http://tempuri.org/IUpdateService/GetNewestVersion2Response")>  _
        Function GetNewestVersion2Async(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal servername As String, ByVal management As String, ByVal minimumStage As CynoDor.Contracts.Update.UpdateStage) As System.Threading.Tasks.Task(Of VersionNumber2)
        
        ''' <summary>
        ''' Returns an array of Uri values, so a single update may point to several files.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetUpdateFile", ReplyAction:="http://tempuri.org/IUpdateService/GetUpdateFileResponse")>  _
        Function GetUpdateFile(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As System.Uri()
        
        ''' <summary>
        ''' Task-returning form of GetUpdateFile with the same Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetUpdateFile", ReplyAction:="http://tempuri.org/IUpdateService/GetUpdateFileResponse")>  _
        Function GetUpdateFileAsync(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As System.Threading.Tasks.Task(Of System.Uri())
        
        ''' <summary>
        ''' The stage parameter here is minimalStage, unlike minimumStage in the other stage-aware
        ''' calls; because the name is serialized into the request, it has to stay as the service
        ''' expects.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetUpdateFile2", ReplyAction:="http://tempuri.org/IUpdateService/GetUpdateFile2Response")>  _
        Function GetUpdateFile2(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal minimalStage As CynoDor.Contracts.Update.UpdateStage) As System.Uri()
        
        ''' <summary>
        ''' Task-returning form of GetUpdateFile2, keeping the same minimalStage parameter name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IUpdateService/GetUpdateFile2", ReplyAction:="http://tempuri.org/IUpdateService/GetUpdateFile2Response")>  _
        Function GetUpdateFile2Async(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal minimalStage As CynoDor.Contracts.Update.UpdateStage) As System.Threading.Tasks.Task(Of System.Uri())
    End Interface
End Namespace
