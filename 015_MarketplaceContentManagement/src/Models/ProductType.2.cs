/*
 * Kinds of app store item, read through IAppStoreItem.Type, with explicit values 0 to 4.
 */
namespace MarketplaceContentManagement.Models
{
    public enum ProductType
    {
        Addin = 0,
        Template = 1,
        Font = 2,
        Symbol = 3,
        Other = 4,
    }
}
