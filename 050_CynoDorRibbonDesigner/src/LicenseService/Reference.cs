// Data contracts of the licence service (ILicenseService); only the members the designer reads.
using System.Runtime.Serialization;

namespace CynoDor.RibbonDesigner.LicenseService
{
    [DataContract(Name = "LizMDB", Namespace = "http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model")]
    public class LizMDB
    {
        [DataMember] public string Key { get; set; }
    }

    [DataContract(Name = "Customer", Namespace = "http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model")]
    public class Customer
    {
        [DataMember] public System.Guid CustomerID { get; set; }
        [DataMember] public string Name { get; set; }
        [DataMember] public string EMail { get; set; }
    }

    [DataContract(Name = "License", Namespace = "http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model")]
    public class License
    {
        [DataMember] public System.Guid CustomerID { get; set; }
        [DataMember] public string AppName { get; set; }
        [DataMember] public System.DateTime ValidTo { get; set; }
        [DataMember] public bool IsTestLicense { get; set; }
    }
}
