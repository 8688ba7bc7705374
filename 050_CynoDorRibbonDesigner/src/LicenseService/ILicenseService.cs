namespace CynoDor.RibbonDesigner.LicenseService {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="LicenseService.ILicenseService")]
    public interface ILicenseService {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ILicenseService/GetCustomerID", ReplyAction="http://tempuri.org/ILicenseService/GetCustomerIDResponse")]
        string GetCustomerID(string key, string serverName, string catalog, LizMDB liz);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ILicenseService/GetCustomer", ReplyAction="http://tempuri.org/ILicenseService/GetCustomerResponse")]
        Customer GetCustomer(System.Guid customerID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ILicenseService/UpdateCustomerMail", ReplyAction="http://tempuri.org/ILicenseService/UpdateCustomerMailResponse")]
        void UpdateCustomerMail(System.Guid customerID, string eMail);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ILicenseService/GetLicense", ReplyAction="http://tempuri.org/ILicenseService/GetLicenseResponse")]
        License[] GetLicense(System.Guid customerID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ILicenseService/GetServerLicense", ReplyAction="http://tempuri.org/ILicenseService/GetServerLicenseResponse")]
        License[] GetServerLicense(System.Guid customerID, string serverName, string catalog);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ILicenseService/CreateTestLicense", ReplyAction="http://tempuri.org/ILicenseService/CreateTestLicenseResponse")]
        void CreateTestLicense(System.Guid customerID, string appName, string serverName, string catalog);
    }
}
