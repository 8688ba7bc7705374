/*
 * Base class for update configuration. Its constructor loads a CommonConfig from that class's
 * configuration file, and its properties pass straight through to that single loaded instance, so
 * every read and write acts on it. Helpers look up components by name or by database-version
 * prefix. Update file names are built by filling the QualifiedFileName format with a component id,
 * the installed and target versions and an extension. Icon paths join IconPath with a component's
 * IconSource.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using CynoDor.Contracts.Update.Model;

namespace CynoDor.Contracts.Update.Config
{
    public abstract class ConfigBase
    {
        /// <summary>
        /// Backing object that every property and lookup delegates to, so values changed through
        /// the setters are held there.
        /// </summary>
        private CommonConfig _Common;

        public ConfigBase()
        {
            // Runs on every construction, so each instance reads the file again. The constructor
            // has no catch, so any exception from deserialization propagates to the caller.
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

        public ComponentConfig GetComponentByDbVersionPrefix(string key)
        {
            // Picks the first component whose prefix is non-null and starts the key, comparing
            // case-insensitively under the current culture. For example, prefix "App" matches key
            // "app 2.1". First throws InvalidOperationException when nothing matches.
            return _Common.Components.Where(c => c.DbVersionPrefix != null && key.StartsWith(c.DbVersionPrefix, StringComparison.CurrentCultureIgnoreCase)).First();
        }

        public string GetFullyQualifiedFileName(string filePath, string baseFileName, string appName, string appComponentName, string installedVersion, string targetVersion, string extension)
        {
            string componentId;
            // For example, baseFileName "Upd" and appName "Core" give "UpdCore". With component
            // "X" they give "UpdCore.X".
            if (string.IsNullOrEmpty(appComponentName))
            {
                componentId = baseFileName + appName;
            }
            else
            {
                componentId = baseFileName + appName + "." + appComponentName;
            }
            // The arguments are passed in the order id, installed version, target version,
            // extension, so the format refers to them as indexes 0 to 3.
            string qualifiedFileName = string.Format(this.QualifiedFileName, componentId, installedVersion, targetVersion, extension);
            string fullyQualifiedFileName;
            // An empty or null path returns the bare file name. Otherwise the name is combined
            // with the folder.
            if (string.IsNullOrEmpty(filePath))
            {
                fullyQualifiedFileName = qualifiedFileName;
            }
            else
            {
                fullyQualifiedFileName = Path.Combine(filePath, qualifiedFileName);
            }
            return fullyQualifiedFileName;
        }

        public string GetFullyQualifiedFileName(string filePath, string baseFileName, string appName, Guid customerId, string installedVersion, string targetVersion, string extension)
        {

            // An empty Guid becomes an empty id, which drops the ".component" suffix. Any other
            // Guid is appended in its default hyphenated form.
            string id = customerId != Guid.Empty ? customerId.ToString() : string.Empty;
            return this.GetFullyQualifiedFileName(filePath, baseFileName, appName, id, installedVersion, targetVersion, extension);
        }

        public string GetAppComponentName()
        {
            string componentName;
            // The first configured component serves as the app component. An empty list yields an
            // empty string.
            if (Components.Count > 0)
            {
                componentName = Components[0].Name;
            }
            else
            {
                componentName = string.Empty;
            }
            return componentName;
        }

        public string GetIconSourcePath(string componentName)
        {
            // Joins with "/" whatever the separators in IconPath. For example, "img" plus "logo"
            // becomes "img/logo.png", while "logo.ico" keeps its extension.
            var source = IconPath + "/" + this.GetComponentByName(componentName).IconSource;
            if (string.IsNullOrEmpty(Path.GetExtension(source)))
            {
                source += ".png";
            }
            return source;
        }
    }
}
