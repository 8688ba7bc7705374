/*
 * Settings for one updatable component, stored as get/set properties over private fields with a
 * public parameterless constructor. Two members are derived rather than stored. IsInstallable is
 * true only when no not-installing message is set. GetDbVersionKey joins the database-version
 * prefix and a version with a space. ConfigBase.GetComponentByDbVersionPrefix relies on that
 * prefix to map such keys back to a component.
 */
namespace CynoDor.Contracts.Update.Model
{
    public class ComponentConfig
    {
        /// <summary>
        /// Backing fields start as null or false until set through the properties.
        /// </summary>
        private string _AppName;
        private string _Name;
        private string _Folder;
        private string _VersionSource;
        private string _DownloadFolder;
        private string _NotInstallingMessage;
        private string _HyperlinkUrl;
        private string _HyperlinkDescription;
        private bool _IsClientSpecific;
        private string _Title;
        private string _IconSource;
        private string _DbVersionPrefix;
        private bool _UseNoMetaInfo;
        private bool _UseNoFileFolder;

        public ComponentConfig()
        {
        }

        public string AppName
        {
            get { return _AppName; }
            set { _AppName = value; }
        }

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        public string Folder
        {
            get { return _Folder; }
            set { _Folder = value; }
        }

        public string VersionSource
        {
            get { return _VersionSource; }
            set { _VersionSource = value; }
        }

        public string DownloadFolder
        {
            get { return _DownloadFolder; }
            set { _DownloadFolder = value; }
        }

        public string NotInstallingMessage
        {
            get { return _NotInstallingMessage; }
            set { _NotInstallingMessage = value; }
        }

        public string HyperlinkUrl
        {
            get { return _HyperlinkUrl; }
            set { _HyperlinkUrl = value; }
        }

        public string HyperlinkDescription
        {
            get { return _HyperlinkDescription; }
            set { _HyperlinkDescription = value; }
        }

        public bool IsClientSpecific
        {
            get { return _IsClientSpecific; }
            set { _IsClientSpecific = value; }
        }

        public string Title
        {
            get { return _Title; }
            set { _Title = value; }
        }

        public string IconSource
        {
            get { return _IconSource; }
            set { _IconSource = value; }
        }

        public string DbVersionPrefix
        {
            get { return _DbVersionPrefix; }
            set { _DbVersionPrefix = value; }
        }

        public bool UseNoMetaInfo
        {
            get { return _UseNoMetaInfo; }
            set { _UseNoMetaInfo = value; }
        }

        public bool UseNoFileFolder
        {
            get { return _UseNoFileFolder; }
            set { _UseNoFileFolder = value; }
        }

        public bool IsInstallable
        {
            get
            {
                // A non-empty NotInstallingMessage is what marks a component as not installable.
                // Both null and empty count as installable.
                return string.IsNullOrEmpty(NotInstallingMessage);
            }
        }

        public string GetDbVersionKey(string version)
        {
            // For example, prefix "DB" and version "3.2" give "DB 3.2". A null prefix yields "
            // 3.2", because concatenation treats null as empty. Because keys built here start with
            // the prefix, the prefix lookup in ConfigBase finds this component again, unless an
            // earlier component's prefix also matches.
            return DbVersionPrefix + " " + version;
        }
    }
}
