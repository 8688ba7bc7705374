using System;
using System.Collections.Generic;
using System.IO;
using MarketplaceContentManagement.Models;

namespace MarketplaceContentManagement.Interfaces
{
    /// <summary>
    /// Store item details, used both for remote store items and for locally stored records of
    /// installed items.
    /// </summary>
    public interface IAppStoreItem
    {
        /// <summary>
        /// Identifier of the item
        /// </summary>
        string AppStoreId { get;  set; }

        /// <summary>
        /// Version of item.
        /// </summary>
        Version Version { get;  set; }

        /// <summary>
        /// Type of the AppStoreItem
        /// </summary>
        ProductType Type { get; }

        /// <summary>
        /// Image address for the item, held as a string rather than a Uri.
        /// </summary>
        string ImageUri { get; set; }

        /// <summary>
        /// The app's name.
        /// </summary>
        string Name { get;  set; }

        /// <summary>
        /// The app's author.
        /// </summary>
        string Author { get;  set; }

        /// <summary>
        /// Path to the item to be downloaded.
        /// </summary>
        Uri PathToItem { get;  set; }

        /// <summary>
        /// The relative path to the item's screen shots.
        /// </summary>
        IEnumerable<Uri> Screenshots { get;  set; }

        /// <summary>
        /// The app's description at a high level.
        /// </summary>
        string ShortDescription { get;  set; }

        /// <summary>
        /// The app's description.
        /// </summary>
        string LongDescription { get;  set; }

        /// <summary>
        /// Whether installation runs a script rather than a plain file copy.
        /// </summary>
        bool UseInstallScript { get; set; }

        /// <summary>
        /// Target folder for the installed item.
        /// </summary>
        string InstallLocation { get; set; }

        /// <summary>
        /// Name of the item's MBX file.
        /// </summary>
        string MbxName { get; set; }

    }

}
