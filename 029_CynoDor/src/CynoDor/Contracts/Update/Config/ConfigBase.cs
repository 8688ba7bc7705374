/*
 * Gives update code access to the shared settings. Each instance loads its own CommonConfig
 * through CommonConfig.Deserialize with the static ConfigFile path, and the properties read and
 * write that in-memory copy. On top of this, the class finds components by name or by database
 * version key, builds update file names from the QualifiedFileName pattern, and composes icon
 * resource paths.
 */
using System.Collections.ObjectModel;

using IOPath = System.IO.Path;
using System.Linq;
using CynoDor.Contracts.Update.Model;
using System;

namespace CynoDor.Contracts.Update.Config
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public abstract class ConfigBase
    {
        private CommonConfig _Common;

        /// <summary>
        /// CommonConfig.ConfigFile must be set before construction, otherwise the built-in defaults
        /// are used.
        /// </summary>
        public ConfigBase()
        {
            _Common = CommonConfig.Deserialize(CommonConfig.ConfigFile);
        }

        public string UpdateFilesFolder
        {
            get { return _Common.UpdateFilesFolder; }
            set { _Common.UpdateFilesFolder = value; }
        }

        public string UpdateMetaInfoFolder
        {
            get { return _Common.UpdateMetaInfoFolder; }
            set { _Common.UpdateMetaInfoFolder = value; }
        }

        public string ZipFileBaseName
        {
            get { return _Common.ZipFileBaseName; }
            set { _Common.ZipFileBaseName = value; }
        }

        public string QualifiedFileName
        {
            get { return _Common.QualifiedFileName; }
            set { _Common.QualifiedFileName = value; }
        }

        public ObservableCollection<ComponentConfig> Components
        {
            get { return _Common.Components; }
            set { _Common.Components = value; }
        }

        public string IconPath
        {
            get { return _Common.IconPath; }
            set { _Common.IconPath = value; }
        }

        public string GetFolder(string componentName)
        {
            return _Common.GetComponentByName(componentName).Folder;
        }

        public ComponentConfig GetComponentByName(string name)
        {
            return _Common.GetComponentByName(name);
        }

        /// <summary>
        /// Returns the first component whose non-null prefix starts key, ignoring case. With the
        /// defaults, "DBUpdate 1.2" gives Project, "CustUpdate 3" gives Customer, and any other key
        /// gives RibbonSdk, whose empty prefix matches everything. First throws
        /// InvalidOperationException when nothing matches.
        /// </summary>
        public ComponentConfig GetComponentByDbVersionPrefix(string key)
        {
            return _Common.Components
                .Where(c => c.DbVersionPrefix != null && key.StartsWith(c.DbVersionPrefix, StringComparison.CurrentCultureIgnoreCase))
                .First();
        }

        /// <summary>
        /// A null or empty appComponentName drops the dot part, e.g. "Update" + "CynoDor" instead
        /// of "Update" + "CynoDor.Customer".
        /// </summary>
        public string GetFullyQualifiedFileName(string filePath, string baseFileName, string appName, string appComponentName, string installedVersion, string targetVersion, string @extension)
        {
            string name;
            if (string.IsNullOrEmpty(appComponentName))
            {
                name = baseFileName + appName;
            }
            else
            {
                name = baseFileName + appName + "." + appComponentName;
            }

            // With the default pattern, baseFileName "Update", appName "App", component
            // "Customer", versions "1.0" and "1.1" and extension "zip" give
            // "UpdateApp.Customer_1.0To1.1.zip". The extension is passed without a dot because the
            // pattern adds it.
            string fileName = string.Format(QualifiedFileName, name, installedVersion, targetVersion, @extension);

            // A null or empty filePath returns the bare file name instead of combining it with a
            // path.
            if (string.IsNullOrEmpty(filePath))
            {
                return fileName;
            }

            return IOPath.Combine(filePath, fileName);
        }

        public string GetFullyQualifiedFileName(string filePath, string baseFileName, string appName, Guid customerId, string installedVersion, string targetVersion, string @extension)
        {
            // Guid.Empty means no customer part; any other id is appended after the dot in its
            // hyphenated ToString form.
            string appComponentName = customerId != Guid.Empty ? customerId.ToString() : string.Empty;
            return GetFullyQualifiedFileName(filePath, baseFileName, appName, appComponentName, installedVersion, targetVersion, @extension);
        }

        public string GetAppComponentName()
        {
            // The first component counts as the application component, and an empty list gives an
            // empty string.
            if (Components.Count > 0)
            {
                return Components[0].Name;
            }

            return string.Empty;
        }

        public string GetIconSourcePath(string componentName)
        {
            // An unknown component name throws KeyNotFoundException from the name index before any
            // path is built.
            string path = IconPath + "/" + GetComponentByName(componentName).IconSource;
            // IconSource without an extension gets ".png", e.g. "CynoDor_LOGO" becomes
            // ".../Images/CynoDor_LOGO.png", while "compression.gif" stays as given.
            if (string.IsNullOrEmpty(IOPath.GetExtension(path)))
            {
                path = path + ".png";
            }

            return path;
        }
    }
}
