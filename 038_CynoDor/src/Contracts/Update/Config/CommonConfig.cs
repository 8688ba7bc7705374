/*
 * Holds the shared update settings and the list of component descriptions, and loads them through
 * XmlSerializer. Deserialize reads the XML file named by the static ConfigFile when it exists;
 * otherwise it reads the static ConfigBytes, and if neither is available it uses the defaults
 * built in InitConfig. Both static properties must therefore be set before anything calls
 * Deserialize, ConfigBase's constructor included, or that call silently falls back to a later
 * source. Components are found by exact, case-sensitive name.
 */
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

using CynoDor.Contracts.Update.Model;
using Microsoft.VisualBasic.CompilerServices;
namespace CynoDor.Contracts.Update.Config
{
    public class CommonConfig
    {
        #region members
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        static string _ConfigFile;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        static byte[] _ConfigBytes;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        string _UpdateFilesFolder;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        string _UpdateMetaInfoFolder;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        string _ZipFileBaseName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        string _QualifiedFileName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        string _IconPath;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ObservableCollection<ComponentConfig> _Components;
        #endregion


        #region properties
        #region properties (instance)
        public string UpdateFilesFolder { get => _UpdateFilesFolder; set => _UpdateFilesFolder = value; }
        public string UpdateMetaInfoFolder { get => _UpdateMetaInfoFolder; set => _UpdateMetaInfoFolder = value; }
        public string ZipFileBaseName { get => _ZipFileBaseName; set => _ZipFileBaseName = value; }
        public string QualifiedFileName { get => _QualifiedFileName; set => _QualifiedFileName = value; }
        public string IconPath { get => _IconPath; set => _IconPath = value; }

        /// <summary>
        /// Each list entry is written and read as a Component element inside the Components
        /// element.
        /// </summary>
        [XmlArrayItem("Component")]
        public ObservableCollection<ComponentConfig> Components { get => _Components; set => _Components = value; }
        #endregion

        #region properties (static)
        public static string ConfigFile { get => _ConfigFile; set => _ConfigFile = value; }
        public static byte[] ConfigBytes { get => _ConfigBytes; set => _ConfigBytes = value; } 
        #endregion
        #endregion

        #region methods
        #region methods (instance)
        /// <summary>
        /// Returns the first component whose Name matches with a binary, case-sensitive comparison,
        /// or null when none matches; CompareString treats null and "" as equal, and Components
        /// must be set or the lookup throws.
        /// </summary>
        public ComponentConfig GetComponentByName(string name)
        {
            var component = Components.FirstOrDefault(c => Operators.CompareString(c.Name, name, false) == 0);
            return component;
        }
        #endregion

        #region methods (static)
        /// <remarks>
        /// Static method für einfachen Zugriff.
        /// </remarks>
        public static CommonConfig Deserialize(string configFile)
        {
            CommonConfig common;
            // File.Exists returns false for a null or empty path, so an unset ConfigFile reaches
            // the next branch without throwing.
            if (File.Exists(configFile))
            {
                using (FileStream fs = new FileStream(configFile, FileMode.Open, FileAccess.Read))
                {
                    var xs = new XmlSerializer(typeof(CommonConfig));
                    common = (CommonConfig)xs.Deserialize(fs);
                }
            }
            else if (ConfigBytes != null)
            {
                MemoryStream stream = new MemoryStream(ConfigBytes);
                var xs = new XmlSerializer(typeof(CommonConfig));
                common = (CommonConfig)xs.Deserialize(stream);
            }
            else
            {
                // No file and no bytes: start from an empty instance and fill in the built-in
                // defaults.
                common = new CommonConfig();
                InitConfig(ref common);
            }

            return common;
        }

        /// <summary>
        /// Fills in the defaults; the order of the three components matters because
        /// ConfigBase.GetAppComponentName takes the first one, so it returns "Project".
        /// </summary>
        private static void InitConfig(ref CommonConfig common)
        {
            var cynoDorProject = new ComponentConfig()
            {
                AppName = "CynoDor",
                Name = "Project",
                Folder = "",
                NotInstallingMessage = "",
                HyperlinkUrl = "http://docs.example/Help/770/Project/index.html?topic_7.htm",
                HyperlinkDescription = "Was ist neu?",
                DownloadFolder = "",
                IsClientSpecific = false,
                Title = "CynoDor",
                VersionSource = "#APPINFO#",
                IconSource = "CynoDor_LOGO",
                DbVersionPrefix = "DBUpdate",
                UseNoFileFolder = false,
                UseNoMetaInfo = false
            };
            // The client-specific component; its DbVersionPrefix "CustUpdate" is what
            // ConfigBase.GetComponentByDbVersionPrefix compares version keys against.
            var customerUpdates = new ComponentConfig()
            {
                AppName = "CynoDor",
                Name = "Customer",
                Folder = "Kunden",
                NotInstallingMessage = "Kundenspezifische Updates müssen manuell installiert werden",
                HyperlinkUrl = "",
                HyperlinkDescription = "",
                DownloadFolder = "Download",
                IsClientSpecific = true,
                Title = "Sonstige Updates",
                VersionSource = "#DBKEY#CustUpdate",
                IconSource = "compression.gif",
                DbVersionPrefix = "CustUpdate",
                UseNoFileFolder = false,
                UseNoMetaInfo = false
            };
            // Its empty DbVersionPrefix matches every key, but it comes last, so with these
            // defaults a key such as "DBUpdate7" still resolves to Project and only keys matching
            // neither earlier prefix fall through to this entry.
            var ribbonSdk = new ComponentConfig()
            {
                AppName = "RibbonSdk",
                Name = "RibbonSdk",
                Folder = "",
                NotInstallingMessage = "",
                HyperlinkUrl = "",
                HyperlinkDescription = "",
                DownloadFolder = "",
                IsClientSpecific = false,
                Title = "",
                VersionSource = "#ASSEMBLY#",
                IconSource = "",
                DbVersionPrefix = "",
                UseNoFileFolder = true,
                UseNoMetaInfo = true
            };
            common.UpdateFilesFolder = "Files";
            common.ZipFileBaseName = "Update";
            common.UpdateMetaInfoFolder = "MetaInfo";
            // Format pattern: {0} base name, {1} installed version, {2} target version, {3}
            // extension, filled in by ConfigBase.GetFullyQualifiedFileName.
            common.QualifiedFileName = "{0}_{1}To{2}.{3}";
            // Prefix that ConfigBase.GetIconSourcePath joins to a component's IconSource with "/".
            common.IconPath = "/CynoDor.Management;component/Images";
            common.Components = new ObservableCollection<ComponentConfig> { cynoDorProject, customerUpdates, ribbonSdk };
        }
        #endregion
        #endregion
    }
}
