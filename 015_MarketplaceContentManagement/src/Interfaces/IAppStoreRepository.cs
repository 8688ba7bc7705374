using System;
using System.Collections.Generic;
using System.Linq;

namespace MarketplaceContentManagement.Interfaces
{
    /// <summary>
    /// Calls to the remote store; each takes a parent window handle to own any dialogs it shows.
    /// </summary>
    public interface IAppStoreRepository
    {
        /// <summary>
        /// Retrieves informaion from the app store, the information is based on the App Store ID.
        /// </summary>
        /// <param name="appStoreId">The unique identifier for the app store product.</param>
        /// <returns></returns>
        IAppStoreItem GetAppStoreItemInfoFromRepository(string appStoreId, IntPtr parentWin);

        /// <summary>
        /// Returns a list of IAppstore items that correspond to the appstoreIds in the collection passed in.
        /// </summary>
        /// <param name="appStoreIdCollection"></param>
        /// <returns></returns>
        IEnumerable<IAppStoreItem> GetAppStoreItemInfoFromRepository(IEnumerable<string> appStoreIdCollection, IntPtr parentWin);

        /// <summary>
        /// Records a purchase or install against the user, with the host application version and
        /// locale.
        /// </summary>
        void WriteTransactionRecord(string productId, string userId, string productVersion, string miProVersion, string localeCode, IntPtr parentWin); 

    }
}
