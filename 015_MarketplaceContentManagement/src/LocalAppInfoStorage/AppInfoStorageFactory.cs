/*
 * Lazily builds and caches one ILocalAppInfoStorage, a SqliteAppInfoStorage since the storage type
 * is fixed. The two folder fields are read only when that instance is built, so set them before
 * the first access; later changes have no effect. If construction throws, nothing is cached and
 * the next access tries again.
 */
using MarketplaceContentManagement.Configuration;
using MarketplaceContentManagement.Interfaces;
using MapInfo.MiPro.micm;
using MapInfo.MiPro.micm.Models;

namespace MarketplaceContentManagement.LocalAppInfoStorage
{
    public class AppInfoStorageFactory
    {
        private static readonly StorageTypes _storageType = StorageTypes.Sqlite;

        public static string LocalAppDataFolderMiPro = "";
        public static string ToolFolder = "";

        private static ILocalAppInfoStorage _instance;
        public static ILocalAppInfoStorage AppInfoStorageInstance
        {
            get
            {
                if (_instance == null)
                {
                    switch (_storageType)
                    {
                        case StorageTypes.Sqlite:
                            _instance = new SqliteAppInfoStorage(LocalAppDataFolderMiPro, ToolFolder);
                            break;
                    }
                }
                return _instance;
            }
        }
    }
}
