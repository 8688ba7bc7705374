// Stand-in for the CynoDor licence web service: the contract as 050's client names it (tempuri.org actions, data
// contracts of CynoDor.LicenseData.Model), answering every question with "unknown / none": no customer id for any
// registration key, no licences, and test licences are not created. A licence server is not rebuilt.
using System;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace CynoDor.LicenseService
{
    [DataContract(Namespace = "http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model")]
    public class LizMDB { [DataMember] public string Key { get; set; } }

    [DataContract(Namespace = "http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model")]
    public class Customer { [DataMember] public Guid CustomerID { get; set; } }

    [DataContract(Namespace = "http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model")]
    public class License { [DataMember] public Guid CustomerID { get; set; } }

    [ServiceContract]
    public interface ILicenseService
    {
        [OperationContract] string GetCustomerID(string key, string serverName, string catalog, LizMDB liz);
        [OperationContract] Customer GetCustomer(Guid customerID);
        [OperationContract] void UpdateCustomerMail(Guid customerID, string eMail);
        [OperationContract] License[] GetLicense(Guid customerID);
        [OperationContract] License[] GetServerLicense(Guid customerID, string serverName, string catalog);
        [OperationContract] void CreateTestLicense(Guid customerID, string appName, string serverName, string catalog);
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    public class LicenseService : ILicenseService
    {
        public string GetCustomerID(string key, string serverName, string catalog, LizMDB liz) => string.Empty;
        public Customer GetCustomer(Guid customerID) => null;
        public void UpdateCustomerMail(Guid customerID, string eMail) => throw new FaultException("Unknown customer.");
        public License[] GetLicense(Guid customerID) => new License[0];
        public License[] GetServerLicense(Guid customerID, string serverName, string catalog) => new License[0];
        public void CreateTestLicense(Guid customerID, string appName, string serverName, string catalog) => throw new FaultException("No test licences are issued.");

        /// <summary>
        /// Hosts the service at the address (basicHttp).
        /// </summary>
        public static ServiceHost Start(Uri address)
        {
            var host = new ServiceHost(new LicenseService(), address);
            host.AddServiceEndpoint(typeof(ILicenseService), new BasicHttpBinding(), "");
            host.Open();
            return host;
        }

        public static void Main(string[] args)
        {
            var address = new Uri(args.Length > 0 ? args[0] : "http://127.0.0.1:8736/LicenseService/");
            using (var host = Start(address))
            {
                Console.WriteLine("LicenseService stand-in (refuses every licence) at " + address + " - Enter ends.");
                Console.ReadLine();
            }
        }
    }
}
