/*
 * Holds fixed identity values for the Marketplace client itself. ClientVersion comes from the
 * running assembly's version when the type initializes.
 */
using System;
using System.Reflection;

namespace MarketplaceContentManagement
{
    public class MarketplaceClientInfo
    {
        public MarketplaceClientInfo()
        {
        }
        public static string ClientVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        public const string ClientProductId = "1";
        public const string ClientName = "Marketplace Client";
        public const string ClientMbxName = "MarketplaceClient.mbx";
        public const string ClientInstallationLocation = @"MarketplaceClient\";
    }
}
