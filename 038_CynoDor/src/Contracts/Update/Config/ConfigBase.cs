/*
 * Base for update applications: each instance loads its own CommonConfig when constructed and
 * passes its settings through as properties, so setters change only that instance's copy and write
 * nothing back to the file. The methods look up components by name or by version-key prefix, build
 * update file names from the QualifiedFileName pattern, and resolve icon paths under IconPath.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;

using CynoDor.Contracts.Update.Config;
using CynoDor.Contracts.Update.Model;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Contracts.Update.Config
{
    /// <summary>
    /// Gemeinsame Konventik für Update-Applikationen
    /// </summary>
    public abstract class ConfigBase
    {
        #region members
        /// <summary>
        /// Per-instance settings; each Deserialize call creates a new object, so instances never
        /// share it.
        /// </summary>
        CommonConfig _Common;
        #endregion


        #region constructor
        public ConfigBase()
        {
            // CommonConfig.ConfigFile or ConfigBytes must be set before construction; otherwise
            // the built-in defaults are used.
            _Common = CommonConfig.Deserialize(CommonConfig.ConfigFile);
        }
        #endregion


        #region properties
        public string UpdateFilesFolder { get => _Common.UpdateFilesFolder; set => _Common.UpdateFilesFolder = value; }
        public string UpdateMetaInfoFolder { get => _Common.UpdateMetaInfoFolder; set => _Common.UpdateMetaInfoFolder = value; }
        public string ZipFileBaseName { get => _Common.ZipFileBaseName; set => _Common.ZipFileBaseName = value; }
        public string QualifiedFileName { get => _Common.QualifiedFileName; set => _Common.QualifiedFileName = value; }

        public ObservableCollection<ComponentConfig> Components { get => _Common.Components; set => _Common.Components = value; }
        public string IconPath { get => _Common.IconPath; set => _Common.IconPath = value; }
        #endregion


        #region methods
        /// <summary>
        /// Gibt einen Unterordner im Update-Laufwerk zurück.
        /// </summary>
        public string GetFolder(string componentName)
        {
            // Throws NullReferenceException when no component has this name, because the lookup
            // returns null.
            var folder = _Common.GetComponentByName(componentName).Folder;
            return folder;
        }

        /// <summary>
        /// Gibt globale Infos zu einer Komponente zurück.
        /// </summary>
        public ComponentConfig GetComponentByName(string name)
        {
            var component = _Common.GetComponentByName(name);
            return component;
        }

        public ComponentConfig GetComponentByDbVersionPrefix(string key)
        {
            // StartsWith throws on a null key; a component without a prefix is skipped, and an
            // empty prefix matches any key.
            var query = from c in _Common.Components
                        where c.DbVersionPrefix != null && key.StartsWith(c.DbVersionPrefix, StringComparison.CurrentCultureIgnoreCase)
                        select c;
            // First throws InvalidOperationException if nothing matches; components are tested in
            // list order, so an earlier prefix wins over a later one.
            var component = query.First();
            return component;
        }

        public string GetFullyQualifiedFileName(string filePath, string baseFileName, string appName, string appComponentName, string installedVersion, string targetVersion, string extension)
        {
            string fileName;
            // CompareString treats "" like null, so an empty component name also gives plain
            // baseFileName + appName with no "." suffix.
            if (Operators.CompareString(appComponentName, null, false) == 0)
                fileName = baseFileName + appName;
            else
                fileName = baseFileName + appName + "." + appComponentName;
            // E.g. "UpdateCynoDor.Project", "7.1", "7.2", "zip" gives
            // "UpdateCynoDor.Project_7.1To7.2.zip".
            fileName = string.Format(QualifiedFileName, fileName, installedVersion, targetVersion, extension);
            string qualifiedFileName;
            if (string.IsNullOrEmpty(filePath))
                qualifiedFileName = fileName;
            else
                qualifiedFileName = System.IO.Path.Combine(filePath, fileName);
            return qualifiedFileName;
        }
        public string GetFullyQualifiedFileName(string filePath, string baseFileName, string appName, Guid customerId, string installedVersion, string targetVersion, string extension)
        {
            // A real customer id becomes the component name in its 36-character hyphenated form;
            // Guid.Empty becomes "", which the overload above treats like null, so no "." suffix
            // is added.
            string clientNr;
            if (customerId != Guid.Empty)
                clientNr = customerId.ToString();
            else
                clientNr = string.Empty;
            var qualifiedFileName = GetFullyQualifiedFileName(filePath, baseFileName, appName, clientNr, installedVersion, targetVersion, extension);
            return qualifiedFileName;
        }

        public string GetAppComponentName()
        {
            // Depends on list order; with the defaults this is "Project", and an empty list gives
            // "".
            var appComponentName = Components.Count > 0 ? Components[0].Name : string.Empty;
            return appComponentName;
        }

        public string GetIconSourcePath(string componentName)
        {
            // Looks the component up by exact name, so an unknown name throws
            // NullReferenceException here.
            var sourcePath = IconPath + "/" + GetComponentByName(componentName).IconSource;
            // Only a missing extension gets ".png": "CynoDor_LOGO" becomes
            // ".../Images/CynoDor_LOGO.png", "compression.gif" stays.
            if (string.IsNullOrEmpty(System.IO.Path.GetExtension(sourcePath)))
                sourcePath = sourcePath + ".png";
            return sourcePath;
        }
        #endregion
    }
}
