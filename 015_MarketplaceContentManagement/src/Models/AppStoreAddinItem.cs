using System;
using System.Collections.Generic;
using System.IO;
using MapInfo.MiPro.micm.Models;
using MarketplaceContentManagement.Interfaces;
using Newtonsoft.Json;

namespace MarketplaceContentManagement.Models
{
    /// <summary>
    /// Describes an available marketplace app
    /// </summary>
    public class AppStoreAddinItem : IAppStoreItem, IComparable<AppStoreAddinItem>
    {
        private string _imageUri = String.Empty;

        public ProductType Type => ProductType.Addin;

        /// <summary>
        /// Version.Parse throws on a null or malformed version string.
        /// </summary>
        public AppStoreAddinItem(string id
            , string name
            , string version
            , Uri path
            , string author = null
            , DateTime? authoredDate = null)
        {
            AppStoreId = id;
            Name = name;
            Version = Version.Parse(version);
            PathToItem = path;
            Author = author;
            AuthoredDate = authoredDate;
            LongDescription = "";
            ShortDescription = "";
            RegisterTool = true;
        }

        /// <summary>
        /// Leaves every property other than the id at its default, Version included. Used when
        /// rebuilding items from local storage.
        /// </summary>
        public AppStoreAddinItem(string id)
        {
            AppStoreId = id;
        }
    
        /// <summary>
        /// Placeholder defaults. The JSON deserializer uses this constructor and then overwrites
        /// the mapped fields.
        /// </summary>
        public AppStoreAddinItem() : this("appstoreid"
            , "addin Name"
            , "0.0.0.1"
            , new Uri("http://URL.to.download.addin"),"Author of addin", new DateTime())
        {
        }

        /// <summary>
        /// AppStoreId for the addin
        /// </summary>
        [JsonProperty(PropertyName = "product_id")]
        public string AppStoreId { get; set; }

        /// <summary>
        /// Version of the store addin
        /// </summary>
        [JsonProperty(PropertyName = "version")]
        public Version Version { get; set; }

        /// <summary>
        /// Friendlyname of the store addin
        /// </summary>
        [JsonProperty(PropertyName = "product_name")]
        public string Name { get; set; }

        /// <summary>
        /// Author of the addin
        /// </summary>
        [JsonProperty(PropertyName = "product_publisher_user_id")]
        public string Author { get; set; }

        /// <summary>
        /// Date Authored
        /// </summary>
        [JsonProperty(PropertyName = "created_datetime_stamp")]
        public DateTime? AuthoredDate { get; set; }

        /// <summary>
        /// Path to the addin archive
        /// </summary>
        public Uri PathToItem { get; set; }

        /// <summary>
        /// Path to any screenshots
        /// </summary>
        public IEnumerable<Uri> Screenshots { get; set; }

        /// <summary>
        /// Description to show in the first tile of the store
        /// </summary>
        [JsonProperty(PropertyName = "product_short_description")]
        public string ShortDescription { get; set; }

        /// <summary>
        /// Description to show in full view of addin
        /// </summary>
        [JsonProperty(PropertyName = "product_long_description")]
        public string LongDescription { get; set; }

        /// <summary>
        /// Location after install
        /// </summary>
        public string InstallLocation { get; set; }

        /// <summary>
        /// Uri or a sub folder path to image.  If sub folder, it will resolve to install location
        /// </summary>
        public string ImageUri
        {
            get
            {                
                return ResolveImageUri();
            }
            set
            {
                _imageUri = value;
            }
        }

        private string ResolveImageUri()
        {
            if (!String.IsNullOrEmpty(_imageUri) && !Uri.IsWellFormedUriString(_imageUri, UriKind.Absolute))
            {
                // Throws if InstallLocation is null, or if the combined path is not absolute.
                return new Uri(Path.Combine(InstallLocation, _imageUri.TrimStart('\\'))).AbsoluteUri;
            }

            return _imageUri ?? string.Empty;
        }

        /// <summary>
        /// Addin will be loaded automatically after install
        /// </summary>
        public bool AutoLoad { set; get; }

        /// <summary>
        /// Using an install script instead of just naively copying
        /// </summary>
        public bool UseInstallScript { get; set; }

        /// <summary>
        /// Name of mbx/Mbo to load on startup
        /// </summary>
        public string MbxName { get; set; }

        public bool RegisterTool { get; set; }

        /// <summary>
        /// Orders by name, then version. Throws NullReferenceException when this item's Version is
        /// null.
        /// </summary>
        public int CompareTo(AppStoreAddinItem obj)
        {
            var result = String.Compare(Name, obj?.Name);
            if (result != 0) return result;
            return Version.CompareTo(obj?.Version);
        }
    }
}
