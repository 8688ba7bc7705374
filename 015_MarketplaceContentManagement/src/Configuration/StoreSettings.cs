using System.Configuration;
using System.Reflection;

namespace MarketplaceContentManagement.Configuration
{
    /// <summary>
    /// Which store the RepositoryFactory asks: "AWS" (the web store at the address of the repositorySection, see
    /// AwsRepositorySettings) or "localfile" (LocalFileRepository). Read from the appSettings key "RepositoryType" of
    /// this library's own config file, like the repositorySection; "AWS" when the key is absent.
    /// </summary>
    public static class StoreSettings
    {
        public static string RepositoryType
        {
            get
            {
                try
                {
                    var config = ConfigurationManager.OpenExeConfiguration(Assembly.GetExecutingAssembly().Location);
                    return config.AppSettings.Settings["RepositoryType"]?.Value ?? "AWS";
                }
                catch (ConfigurationErrorsException)
                {
                    return "AWS";
                }
            }
        }
    }
}
