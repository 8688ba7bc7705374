/*
 * Holds the shared update settings: folder names, a zip base name, a format pattern for update
 * file names, an icon path and an observable list of component settings. Deserialize reads these
 * from an XML file when the file exists, and otherwise builds defaults with three components.
 * Assigning the Components collection hooks its CollectionChanged event, and each item added
 * afterwards is indexed by Name for GetComponentByName. Items already in a collection when it is
 * assigned are not indexed. The static ConfigFile path is what ConfigBase passes to Deserialize.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.IO;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;
using CynoDor.Contracts.Update.Model;

namespace CynoDor.Contracts.Update.Config
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class CommonConfig
    {
        /// <summary>
        /// Name index filled only by Components_CollectionChanged for items added to the current
        /// collection.
        /// </summary>
        private Dictionary<string, ComponentConfig> _ComponentsByName;
        /// <summary>
        /// Static, so one path is shared by every instance and every ConfigBase; a null path or a
        /// path to an absent file makes Deserialize return the defaults.
        /// </summary>
        private static string _ConfigFile;
        private string _UpdateFilesFolder;
        private string _UpdateMetaInfoFolder;
        private string _ZipFileBaseName;
        private string _QualifiedFileName;
        private string _IconPath;
        private ObservableCollection<ComponentConfig> _componentsCollection;

        public CommonConfig()
        {
            _ComponentsByName = new Dictionary<string, ComponentConfig>();
        }

        public static string ConfigFile
        {
            get { return _ConfigFile; }
            set { _ConfigFile = value; }
        }

        /// <summary>
        /// File.Exists returns false for a null path, so that case also gets the InitConfig
        /// defaults. A file that exists but is not valid XML for this type makes XmlSerializer
        /// throw InvalidOperationException, which is not caught. The using block disposes the
        /// stream before the result is returned.
        /// </summary>
        public static CommonConfig Deserialize(string configFile)
        {
            if (File.Exists(configFile))
            {
                using (FileStream stream = new FileStream(configFile, FileMode.Open, FileAccess.Read))
                {
                    return (CommonConfig)new XmlSerializer(typeof(CommonConfig)).Deserialize(stream);
                }
            }

            CommonConfig common = new CommonConfig();
            InitConfig(ref common);
            return common;
        }

        /// <summary>
        /// Fills common with three components in a fixed order: Project, Customer, RibbonSdk. The
        /// order matters to ConfigBase, because GetAppComponentName returns the first entry's Name
        /// and the prefix lookup takes the first match.
        /// </summary>
        private static void InitConfig(ref CommonConfig common)
        {
            ComponentConfig projectComponent = new ComponentConfig();
            projectComponent.AppName = "CynoDor";
            projectComponent.Name = "Project";
            projectComponent.Folder = "";
            projectComponent.NotInstallingMessage = "";
            projectComponent.HyperlinkUrl = "http://www.help.example/Help/750/Project/index.html?topic_7.htm";
            projectComponent.HyperlinkDescription = "Was ist neu?";
            projectComponent.DownloadFolder = "";
            projectComponent.IsClientSpecific = false;
            projectComponent.Title = "CynoDor";
            projectComponent.VersionSource = "#APPINFO#";
            projectComponent.IconSource = "CynoDor_LOGO";
            projectComponent.DbVersionPrefix = "DBUpdate";
            projectComponent.UseNoFileFolder = false;
            projectComponent.UseNoMetaInfo = false;

            ComponentConfig customerComponent = new ComponentConfig();
            customerComponent.AppName = "CynoDor";
            customerComponent.Name = "Customer";
            customerComponent.Folder = "Kunden";
            customerComponent.NotInstallingMessage = "Kundenspezifische Updates müssen manuell installiert werden";
            customerComponent.HyperlinkUrl = "";
            customerComponent.HyperlinkDescription = "";
            customerComponent.DownloadFolder = "Download";
            customerComponent.IsClientSpecific = true;
            customerComponent.Title = "Sonstige Updates";
            customerComponent.VersionSource = "#DBKEY#CustUpdate";
            customerComponent.IconSource = "compression.gif";
            customerComponent.DbVersionPrefix = "CustUpdate";
            customerComponent.UseNoFileFolder = false;
            customerComponent.UseNoMetaInfo = false;

            ComponentConfig ribbonComponent = new ComponentConfig();
            ribbonComponent.AppName = "RibbonSdk";
            ribbonComponent.Name = "RibbonSdk";
            ribbonComponent.Folder = "";
            ribbonComponent.NotInstallingMessage = "";
            ribbonComponent.HyperlinkUrl = "";
            ribbonComponent.HyperlinkDescription = "";
            ribbonComponent.DownloadFolder = "";
            ribbonComponent.IsClientSpecific = false;
            ribbonComponent.Title = "";
            ribbonComponent.VersionSource = "#ASSEMBLY#";
            ribbonComponent.IconSource = "";
            // The empty prefix matches every key in ConfigBase.GetComponentByDbVersionPrefix, so
            // this component is chosen only when no component listed before it matches.
            ribbonComponent.DbVersionPrefix = "";
            ribbonComponent.UseNoFileFolder = true;
            ribbonComponent.UseNoMetaInfo = true;

            common.UpdateFilesFolder = "Files";
            common.ZipFileBaseName = "Update";
            common.UpdateMetaInfoFolder = "MetaInfo";
            // Format arguments are name, installed version, target version and extension, e.g.
            // "UpdateCynoDor_1.0To1.1.zip".
            common.QualifiedFileName = "{0}_{1}To{2}.{3}";
            common.IconPath = "/CynoDor.Management;component/Images";
            // The collection must be assigned before the Add calls, so that the setter attaches
            // the handler. Each Add then indexes its component by Name, which makes
            // GetComponentByName("Customer") work at once.
            common.Components = new ObservableCollection<ComponentConfig>();
            common.Components.Add(projectComponent);
            common.Components.Add(customerComponent);
            common.Components.Add(ribbonComponent);
        }

        public string UpdateFilesFolder
        {
            get { return _UpdateFilesFolder; }
            set { _UpdateFilesFolder = value; }
        }

        public string UpdateMetaInfoFolder
        {
            get { return _UpdateMetaInfoFolder; }
            set { _UpdateMetaInfoFolder = value; }
        }

        public string ZipFileBaseName
        {
            get { return _ZipFileBaseName; }
            set { _ZipFileBaseName = value; }
        }

        public string QualifiedFileName
        {
            get { return _QualifiedFileName; }
            set { _QualifiedFileName = value; }
        }

        public string IconPath
        {
            get { return _IconPath; }
            set { _IconPath = value; }
        }

        /// <summary>
        /// Moves the CollectionChanged subscription from the old collection to the new one, so
        /// later edits to a replaced collection no longer reach the index. Synchronized makes the
        /// setter lock on this instance while it runs.
        /// </summary>
        private ObservableCollection<ComponentConfig> _Components
        {
            get { return _componentsCollection; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_componentsCollection != null)
                {
                    _componentsCollection.CollectionChanged -= Components_CollectionChanged;
                }

                _componentsCollection = value;

                if (_componentsCollection != null)
                {
                    _componentsCollection.CollectionChanged += Components_CollectionChanged;
                }
            }
        }

        /// <summary>
        /// XmlArrayItem writes each component as a Component element inside the Components element.
        /// </summary>
        [XmlArrayItem("Component")]
        public ObservableCollection<ComponentConfig> Components
        {
            get { return _Components; }
            set { _Components = value; }
        }

        /// <summary>
        /// Reads the index directly: an unknown name throws KeyNotFoundException and a null name
        /// throws ArgumentNullException.
        /// </summary>
        public ComponentConfig GetComponentByName(string name)
        {
            return _ComponentsByName[name];
        }

        private void Components_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Events that carry no new items, such as Remove or the Reset raised by Clear, leave
            // the index unchanged.
            if (e.NewItems == null)
            {
                return;
            }

            foreach (ComponentConfig component in e.NewItems)
            {
                // Dictionary.Add throws ArgumentException for a second component with the same
                // Name, and ArgumentNullException for a null Name. Either exception surfaces from
                // the collection's Add call.
                _ComponentsByName.Add(component.Name, component);
            }
        }
    }
}
