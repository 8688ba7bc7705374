using System;
using System.Configuration;
using System.Reflection;

namespace MarketplaceContentManagement.Configuration
{
    /// <summary>
    /// Configuration section named "repositorySection" in the config file of the executing
    /// assembly; every getter trims trailing separators so the composed URLs never get doubled
    /// characters.
    /// </summary>
    public class AwsRepositorySettings : ConfigurationSection
    {

        private const string _bucketHost = "s3.amazonaws.com";
        private const string _sectionName = "repositorySection";

        private static AwsRepositorySettings _awsRepositorySettings;

        /// <summary>
        /// The domain for the AWS API Gateway to query.
        /// </summary>
        [ConfigurationProperty("domain", DefaultValue = "https://api.marketplace.example")]
        public string Domain { get { return ((string)this["domain"]).TrimEnd('/'); } }

        /// <summary>
        /// The AWS API environment that is currently operating.
        /// </summary>
        [ConfigurationProperty("environment", DefaultValue = "prod")]
        public string Environment { get { return ((string)this["environment"]).TrimEnd('/'); } }

        /// <summary>
        /// The name of the API store to retrieve data
        /// </summary>
        [ConfigurationProperty("appStoreName", DefaultValue = "appstore")]
        public string AppStoreName { get { return ((string)this["appStoreName"]).TrimEnd('/'); } }

        /// <summary>
        /// The version of the API calls to use
        /// </summary>
        [ConfigurationProperty("version", DefaultValue = "v1")]
        public string ApiVersion { get { return ((string)this["version"]).TrimEnd('/'); } }

        /// <summary>
        /// The domain for the marketplace.
        /// </summary>
        [ConfigurationProperty("marketplaceHome", DefaultValue ="http://marketplace.example")]
        public string MarketplaceHome { get { return ((string)this["marketplaceHome"]).TrimEnd('/'); } }

        /// <summary>
        /// This bucket is also referred to as the hostname.
        /// </summary>
        [ConfigurationProperty("productBucket", DefaultValue = "example-appstore-prod")]
        public string ProductBucket { get { return ((string)this["productBucket"]).TrimEnd('.'); } }
        
        /// <summary>
        /// With the default bucket this gives "example-appstore-prod.s3.amazonaws.com"; the
        /// bucket's trailing dots are trimmed so the join has a single dot.
        /// </summary>
        public static string ProductHost { get { return $"{RepositorySettings.ProductBucket}.{_bucketHost}"; } }

        public static string AwsUriString { get { return $"{RepositorySettings.Domain}/{RepositorySettings.Environment}/{RepositorySettings.AppStoreName}/{RepositorySettings.ApiVersion}/"; } }

        public static string MarketplaceHomeUrl { get { return $"{RepositorySettings.MarketplaceHome}"; } }

        /// <summary>
        /// Loaded once and cached; later edits to the config file are not seen until the process
        /// restarts. The lazy check is not locked, so concurrent first calls may each load the
        /// section.
        /// </summary>
        public static AwsRepositorySettings RepositorySettings
        {
            get
            {
                if (_awsRepositorySettings == null)
                {
                    try
                    {
                        // Opens the config belonging to this library's assembly, not the host
                        // process, so settings come from the library's own config file.
                        System.Configuration.Configuration config = ConfigurationManager.OpenExeConfiguration(Assembly.GetExecutingAssembly().Location);
                        // A missing section falls back to an instance holding only the default
                        // values.
                        _awsRepositorySettings = (config.GetSection(_sectionName) as AwsRepositorySettings) ?? new AwsRepositorySettings();
                    }
                    catch (ConfigurationErrorsException)
                    {
                        _awsRepositorySettings = new AwsRepositorySettings();
                    }
                }
                return _awsRepositorySettings;
            }
        }
    }
}
