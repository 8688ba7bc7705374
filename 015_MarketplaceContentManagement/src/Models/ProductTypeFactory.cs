/*
 * Creates an empty item for a stored product type, holding only its id for the caller to fill in.
 * Only Addin yields an object, an AppStoreAddinItem; every other type returns null.
 */
using MarketplaceContentManagement.Interfaces;

namespace MarketplaceContentManagement.Models
{
    public class ProductTypeFactory
    {
        public static IAppStoreItem CreateAppStoreProduct(ProductType prodType, string productId)
        {
            IAppStoreItem returnValue = null;

            switch (prodType)
            {
                case ProductType.Addin:
                    {
                        // The id-only constructor leaves Version and the other fields unset.
                        returnValue = new AppStoreAddinItem(productId);
                        break;
                    }

                case ProductType.Template:
                    break;

                case ProductType.Font:
                    break;

                case ProductType.Symbol:
                    break;

                case ProductType.Other:
                    break;

            }
            return returnValue;
        }
    }
}
