' Declares the client-side WCF contract for a remote license service. The attributes map each
' method to a SOAP action. The ConfigurationName ties the contract to an endpoint in the
' application configuration. GetCustomerID looks up a customer identifier from a key, a server
' name, a catalog and a LizMDB value, and returns it as a String. Every other operation takes the
' customer as a Guid. Reading customer data, updating the mail address, listing licenses and
' creating a test license are each separate request-reply calls.
Option Strict On
Option Explicit On


Namespace LicenseService
    
    ''' <summary>
    ''' A proxy built on this contract looks up its client endpoint by this ConfigurationName, so
    ''' the contract entry in the configuration has to use the same name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="LicenseService.ILicenseService")>  _
    Public Interface ILicenseService
        
        ''' <summary>
        ''' WCF dispatches messages by their Action, so these Action and ReplyAction strings must
        ''' equal the ones the service expects, or the call fails.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILicenseService/GetCustomerID", ReplyAction:="http://tempuri.org/ILicenseService/GetCustomerIDResponse")>  _
        Function GetCustomerID(ByVal key As String, ByVal serverName As String, ByVal catalog As String, ByVal liz As Global.CynoDor.Project.Management.Shared.LicenseService.LizMDB) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILicenseService/GetCustomer", ReplyAction:="http://tempuri.org/ILicenseService/GetCustomerResponse")>  _
        Function GetCustomer(ByVal customerID As System.Guid) As Global.CynoDor.Project.Management.Shared.LicenseService.Customer
        
        ''' <summary>
        ''' Declared as a Sub, but it is still request-reply because a ReplyAction is given, so the
        ''' caller waits for the reply and receives service faults.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILicenseService/UpdateCustomerMail", ReplyAction:="http://tempuri.org/ILicenseService/UpdateCustomerMailResponse")>  _
        Sub UpdateCustomerMail(ByVal customerID As System.Guid, ByVal eMail As String)
        
        ''' <summary>
        ''' Returns the customer's licenses as an array.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILicenseService/GetLicense", ReplyAction:="http://tempuri.org/ILicenseService/GetLicenseResponse")>  _
        Function GetLicense(ByVal customerID As System.Guid) As Global.CynoDor.Project.Management.Shared.LicenseService.License()
        
        ''' <summary>
        ''' Narrows the license query to one server name and catalog, in addition to the customer.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILicenseService/GetServerLicense", ReplyAction:="http://tempuri.org/ILicenseService/GetServerLicenseResponse")>  _
        Function GetServerLicense(ByVal customerID As System.Guid, ByVal serverName As String, ByVal catalog As String) As Global.CynoDor.Project.Management.Shared.LicenseService.License()
        
        ''' <summary>
        ''' Takes an application name besides the server and catalog, and returns nothing; like the
        ''' others it is request-reply because a ReplyAction is set.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILicenseService/CreateTestLicense", ReplyAction:="http://tempuri.org/ILicenseService/CreateTestLicenseResponse")>  _
        Sub CreateTestLicense(ByVal customerID As System.Guid, ByVal appName As String, ByVal serverName As String, ByVal catalog As String)
    End Interface
End Namespace
