using MarketplaceContentManagement.Models;

namespace MarketplaceContentManagement.Interfaces
{
    /// <summary>
    /// Local record of installed items, keyed by product ID.
    /// </summary>
    public interface ILocalAppInfoStorage
    {

        /// <summary>
        /// Retrieves the information stored locally for a specified product ID.
        /// </summary>
        /// <param name="productId"></param>
        /// <returns></returns>
        IAppStoreItem GetProductInformation(string productId);

        void AddProduct(IAppStoreItem product);

        void UpdateProductVersion(string productId, string newVersionNumber);

        /// <summary>
        /// Adds the product if absent, otherwise updates the existing record.
        /// </summary>
        void UpsertProduct(IAppStoreItem product);


    }
}
