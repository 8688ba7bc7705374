/*
 * Two storage kinds: LocalFile (0) and Sqlite (1), numbered by declaration order.
 */
namespace MarketplaceContentManagement.LocalAppInfoStorage
{
    public enum StorageTypes
    {
        LocalFile,
        Sqlite
    }
}
