/*
 * Picks and caches one IAppStoreRepository on its first access, based on
 * StoreSettings.RepositoryType. The setting is read only on that first access, so later changes to
 * it are ignored.
 */
using MarketplaceContentManagement.Configuration;
using MarketplaceContentManagement.Interfaces;

namespace MarketplaceContentManagement.RepoImplementations
{
    public class RepositoryFactory
    {
        private static IAppStoreRepository _instance;

        public static IAppStoreRepository Instance
        {
            get
            {
                if (_instance == null)
                {
                    // Matched case-sensitively: only "AWS" selects AwsRepository, while
                    // "localfile", any other value and null all get LocalFileRepository.
                    switch (StoreSettings.RepositoryType)
                    {
                        case "AWS":
                            _instance = new AwsRepository();
                            break;

                        case "localfile":
                        default:
                            _instance = new LocalFileRepository();
                            break;
                    }


                }

                return _instance;
            }
        }
    }
}
