' Client proxy for the update service. Each method forwards its arguments unchanged to the channel
' that System.ServiceModel's ClientBase builds for IUpdateService, and returns the service's
' reply. The constructors choose how the endpoint is found: from application configuration by
' default, or by name, address or explicit binding. Every operation comes as a blocking call and
' as a Task-returning form with the same parameters. Service faults and communication errors
' surface as exceptions, either from the blocking call or from the awaited Task. The
' DebuggerStepThrough attribute makes the debugger step over these members.
Namespace UpdateService
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class UpdateServiceClient
        Inherits System.ServiceModel.ClientBase(Of CynoDor.UpdateBaseLib.UpdateService.IUpdateService)
        Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService
        
        ''' <summary>
        ''' Reads the endpoint for the IUpdateService contract from application configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            ' Selects the named endpoint element from configuration, for when several are defined.
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' Takes the binding and behaviors from the named configuration but sends to
            ' remoteAddress instead of the configured address.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Needs no configuration file, because the binding and address are supplied in code.
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Returns an UpdateInfo array from the service for the given app, component, installed
        ''' version and customerID. The channel is opened on first use if it is not already open.
        ''' </summary>
        Public Function GetUpdateInfos(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As CynoDor.UpdateBaseLib.UpdateService.UpdateInfo() Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetUpdateInfos
            Return MyBase.Channel.GetUpdateInfos(appName, componentName, installedVersion, customerID)
        End Function
        
        ''' <summary>
        ''' Sends the same request as GetUpdateInfos. The Task completes when the reply arrives, and
        ''' a service error faults the Task instead of throwing at the call.
        ''' </summary>
        Public Function GetUpdateInfosAsync(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As System.Threading.Tasks.Task(Of CynoDor.UpdateBaseLib.UpdateService.UpdateInfo()) Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetUpdateInfosAsync
            Return MyBase.Channel.GetUpdateInfosAsync(appName, componentName, installedVersion, customerID)
        End Function
        
        ''' <summary>
        ''' Adds minimumStage to the GetUpdateInfos arguments and passes it through unchanged.
        ''' </summary>
        Public Function GetUpdateInfos2(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal minimumStage As CynoDor.Contracts.Update.UpdateStage) As CynoDor.UpdateBaseLib.UpdateService.UpdateInfo() Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetUpdateInfos2
            Return MyBase.Channel.GetUpdateInfos2(appName, componentName, installedVersion, customerID, minimumStage)
        End Function
        
        ''' <summary>
        ''' Task-returning form of GetUpdateInfos2, with the arguments forwarded in the same order.
        ''' </summary>
        Public Function GetUpdateInfos2Async(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal minimumStage As CynoDor.Contracts.Update.UpdateStage) As System.Threading.Tasks.Task(Of CynoDor.UpdateBaseLib.UpdateService.UpdateInfo()) Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetUpdateInfos2Async
            Return MyBase.Channel.GetUpdateInfos2Async(appName, componentName, installedVersion, customerID, minimumStage)
        End Function
        
        ''' <summary>
        ''' Returns a single VersionNumber rather than an array, for the same four arguments as
        ''' GetUpdateInfos.
        ''' </summary>
        Public Function GetNewestVersion(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As CynoDor.UpdateBaseLib.UpdateService.VersionNumber Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetNewestVersion
            Return MyBase.Channel.GetNewestVersion(appName, componentName, installedVersion, customerID)
        End Function
        
        ''' <summary>
        ''' Task-returning form of GetNewestVersion; the VersionNumber becomes available when the
        ''' Task completes.
        ''' </summary>
        Public Function GetNewestVersionAsync(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As System.Threading.Tasks.Task(Of CynoDor.UpdateBaseLib.UpdateService.VersionNumber) Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetNewestVersionAsync
            Return MyBase.Channel.GetNewestVersionAsync(appName, componentName, installedVersion, customerID)
        End Function
        
        ''' <summary>
        ''' Extends GetNewestVersion with servername and management strings, which are passed
        ''' through as given.
        ''' </summary>
        Public Function GetNewestVersionEx(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal servername As String, ByVal management As String) As CynoDor.UpdateBaseLib.UpdateService.VersionNumber Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetNewestVersionEx
            Return MyBase.Channel.GetNewestVersionEx(appName, componentName, installedVersion, customerID, servername _
                            , management)
        End Function
        
        ''' <summary>
        ''' Task-returning form of GetNewestVersionEx, forwarding all six arguments in order.
        ''' </summary>
        Public Function GetNewestVersionExAsync(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal servername As String, ByVal management As String) As System.Threading.Tasks.Task(Of CynoDor.UpdateBaseLib.UpdateService.VersionNumber) Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetNewestVersionExAsync
            Return MyBase.Channel.GetNewestVersionExAsync(appName, componentName, installedVersion, customerID, servername _
                            , management)
        End Function
        
        ''' <summary>
        ''' Combines the GetNewestVersionEx arguments with minimumStage and returns a VersionNumber2
        ''' instead of a VersionNumber.
        ''' </summary>
        Public Function GetNewestVersion2(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal servername As String, ByVal management As String, ByVal minimumStage As CynoDor.Contracts.Update.UpdateStage) As CynoDor.UpdateBaseLib.UpdateService.VersionNumber2 Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetNewestVersion2
            Return MyBase.Channel.GetNewestVersion2(appName, componentName, installedVersion, customerID, servername _
                            , management, minimumStage)
        End Function
        
        ''' <summary>
        ''' Task-returning form of GetNewestVersion2, forwarding all seven arguments in order.
        ''' </summary>
        Public Function GetNewestVersion2Async(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal servername As String, ByVal management As String, ByVal minimumStage As CynoDor.Contracts.Update.UpdateStage) As System.Threading.Tasks.Task(Of CynoDor.UpdateBaseLib.UpdateService.VersionNumber2) Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetNewestVersion2Async
            Return MyBase.Channel.GetNewestVersion2Async(appName, componentName, installedVersion, customerID, servername _
                            , management, minimumStage)
        End Function
        
        ''' <summary>
        ''' Returns Uri values from the service; the proxy does not fetch their content itself.
        ''' </summary>
        Public Function GetUpdateFile(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As System.Uri() Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetUpdateFile
            Return MyBase.Channel.GetUpdateFile(appName, componentName, installedVersion, customerID)
        End Function
        
        ''' <summary>
        ''' Task-returning form of GetUpdateFile, yielding the Uri array when the reply arrives.
        ''' </summary>
        Public Function GetUpdateFileAsync(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid) As System.Threading.Tasks.Task(Of System.Uri()) Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetUpdateFileAsync
            Return MyBase.Channel.GetUpdateFileAsync(appName, componentName, installedVersion, customerID)
        End Function
        
        ''' <summary>
        ''' Works like GetUpdateFile with a stage argument. That argument is named minimalStage here
        ''' but sits in the same position as minimumStage in the other calls.
        ''' </summary>
        Public Function GetUpdateFile2(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal minimalStage As CynoDor.Contracts.Update.UpdateStage) As System.Uri() Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetUpdateFile2
            Return MyBase.Channel.GetUpdateFile2(appName, componentName, installedVersion, customerID, minimalStage)
        End Function
        
        ''' <summary>
        ''' Task-returning form of GetUpdateFile2, forwarding minimalStage unchanged.
        ''' </summary>
        Public Function GetUpdateFile2Async(ByVal appName As String, ByVal componentName As String, ByVal installedVersion As String, ByVal customerID As System.Guid, ByVal minimalStage As CynoDor.Contracts.Update.UpdateStage) As System.Threading.Tasks.Task(Of System.Uri()) Implements CynoDor.UpdateBaseLib.UpdateService.IUpdateService.GetUpdateFile2Async
            Return MyBase.Channel.GetUpdateFile2Async(appName, componentName, installedVersion, customerID, minimalStage)
        End Function
    End Class
End Namespace
