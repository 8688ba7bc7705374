/*
 * Shared constants: the start-up log message and the Marketplace help identifier.
 */
namespace MarketplaceClient
{
    public class Constants
    {
        public const string initEvent = "The Marketplace Client is loaded.";

        public const int MarketplaceHelpId = 0;
    }
}
