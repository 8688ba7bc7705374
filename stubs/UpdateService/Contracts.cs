// Stand-in for the CynoDor update web service: the service contract and data contracts as the client
// (009 UpdateService/IUpdateService.vb, UpdateInfo.vb, VersionNumber(2).vb, CynoDorHyperlink.vb) sends and reads them.
using System;
using System.Runtime.Serialization;
using System.ServiceModel;
using CynoDor.Contracts.Update;

namespace CynoDor.UpdateService
{
    [ServiceContract(Name = "IUpdateService", Namespace = "http://tempuri.org/")]
    public interface IUpdateService
    {
        [OperationContract] UpdateInfo[] GetUpdateInfos(string appName, string componentName, string installedVersion, Guid customerID);
        [OperationContract] UpdateInfo[] GetUpdateInfos2(string appName, string componentName, string installedVersion, Guid customerID, UpdateStage minimumStage);
        [OperationContract] VersionNumber GetNewestVersion(string appName, string componentName, string installedVersion, Guid customerID);
        [OperationContract] VersionNumber GetNewestVersionEx(string appName, string componentName, string installedVersion, Guid customerID, string servername, string management);
        [OperationContract] VersionNumber2 GetNewestVersion2(string appName, string componentName, string installedVersion, Guid customerID, string servername, string management, UpdateStage minimumStage);
        [OperationContract] Uri[] GetUpdateFile(string appName, string componentName, string installedVersion, Guid customerID);
        [OperationContract] Uri[] GetUpdateFile2(string appName, string componentName, string installedVersion, Guid customerID, UpdateStage minimalStage);
    }

    public static class Ns { public const string Data = "http://schemas.datacontract.org/2004/07/CynoDor.UpdateService"; }

    [DataContract(Name = "VersionNumber", Namespace = Ns.Data), KnownType(typeof(VersionNumber2))]
    public class VersionNumber
    {
        [DataMember(Name = "_Build", IsRequired = true)] public int Build;
        [DataMember(Name = "_Major", IsRequired = true)] public int Major;
        [DataMember(Name = "_Minor", IsRequired = true)] public int Minor;
        [DataMember(Name = "_Revision", IsRequired = true)] public int Revision;
    }

    [DataContract(Name = "VersionNumber2", Namespace = Ns.Data)]
    public class VersionNumber2 : VersionNumber
    {
        [DataMember(Name = "_Stage", IsRequired = true)] public UpdateStage Stage;
    }

    [DataContract(Name = "CynoDorHyperlink", Namespace = Ns.Data)]
    public class CynoDorHyperlink
    {
        [DataMember(Name = "_Name", IsRequired = true)] public string Name;
        [DataMember(Name = "_Url", IsRequired = true)] public string Url;
    }

    [DataContract(Name = "UpdateInfo", Namespace = Ns.Data)]
    public class UpdateInfo
    {
        [DataMember(Name = "_AppName", IsRequired = true)] public string AppName;
        [DataMember(Name = "_ComponentName", IsRequired = true)] public string ComponentName;
        [DataMember(Name = "_Filename", IsRequired = true)] public string Filename;
        [DataMember(Name = "_NewestVersion", IsRequired = true)] public VersionNumber2 NewestVersion;
        [DataMember(Name = "_Title", IsRequired = true)] public string Title;
        [DataMember(Name = "_UpdateMessage", IsRequired = true)] public string UpdateMessage;
        [DataMember(Name = "_WhatsNewFiles", IsRequired = true)] public CynoDorHyperlink[] WhatsNewFiles;
        [DataMember(Name = "_ZipFileSize", IsRequired = true)] public string ZipFileSize;
    }
}
