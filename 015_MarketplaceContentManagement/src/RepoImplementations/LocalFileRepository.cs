/*
 * Repository that serves one built-in add-in description without contacting any store, returning
 * it for whatever id is asked.
 */
using System;
using MarketplaceContentManagement.Interfaces;
using MarketplaceContentManagement.Models;

namespace MarketplaceContentManagement.RepoImplementations
{
    public class LocalFileRepository : IAppStoreRepository
    {
        public IAppStoreItem GetAppStoreItemInfoFromRepository(string appStoreId, IntPtr parentWin)
        {
            AppStoreAddinItem returnValue = null;
            {
                // A new item is built on every call with the same fixed values whatever appStoreId
                // is passed; only AuthoredDate varies, set to today's date. The archive path is a
                // local file URI and the install location starts with a tilde.
                returnValue = new AppStoreAddinItem("1",
                    "App Store Client",
                    "0.0.4.0",
                    new Uri("file://C:\\Work\\appstorerepo\\AppStoreClientAddin\\AppStoreClient.zip"),
                    @"Example Publisher",
                    DateTime.Today.Date)
                {
                    InstallLocation = "~\\Tools\\AppStoreClient\\",
                    MbxName = "AppStoreClient.mbx",
                    AutoLoad = false,
                    RegisterTool = true
                };
            }
            return returnValue;
        }

        public System.Collections.Generic.IEnumerable<IAppStoreItem> GetAppStoreItemInfoFromRepository(System.Collections.Generic.IEnumerable<string> appStoreIdCollection, IntPtr parentWin)
        {
            throw new NotImplementedException();
        }

        public void WriteTransactionRecord(string productId, string userId, string productVersion, string miProVersion, string localeCode, IntPtr parentWin)
        {
            throw new NotImplementedException();
        }
    }
}
