/*
 * Reads and writes the application's XML settings file, which holds one SQL-Server entry, a list
 * of named management configurations and a license server entry, using one cached XmlSerializer.
 * LoadFromFile builds an instance and remembers the path, and Refresh and Save reuse that path.
 * Save raises HasSaved only after the file was written. CurrentConfig finds a named configuration,
 * or derives one from the SQL-Server entry, and caches it. SaveCurrentConfig works on that cached
 * entry, so CurrentConfig has to run before it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using CynoDor.Contracts;
using CynoDor.Shared.Error;
using CynoDor.Shared.Tools;

namespace CynoDor.Project.Contracts.Config
{
    [Serializable]
    [XmlRoot("Ini")]
    public class AppSettings
    {
        /// <summary>
        /// Backing delegate for HasSaved, invoked by Save after a successful write.
        /// </summary>
        private EventHandler _hasSavedHandler;

        public event EventHandler HasSaved
        {
            add => _hasSavedHandler += value;
            remove => _hasSavedHandler -= value;
        }

        /// <summary>
        /// Shared by all instances and created on the first Serialize or Deserialize call, so every
        /// later call reuses the same serializer.
        /// </summary>
        private static XmlSerializer _xmlSerializer;

        /// <summary>
        /// Last result of CurrentConfig, returned again while the same name is requested.
        /// </summary>
        [XmlIgnore]
        private ManagementConfiguration _currentConfig;

        [XmlIgnore]
        private string FileName { get; set; }

        [XmlElement("SQL-Server")]
        public SqlServer SqlServer { get; set; }

        [XmlElement("ManagementConfiguration")]
        public List<ManagementConfiguration> ManagementConfigurations { get; set; }

        [XmlElement("LicenseServer")]
        public ManagementConfiguration LicenseServer { get; set; }

        /// <summary>
        /// Gibt die Configuration eines ProjektManagements zurück.
        /// Existiert die angegebene Konfiguration nicht, wird die
        /// Standard-Konfiguration kopiert. Fehlt auch diese, wird sie nur
        /// bei createNewSetting = true angelegt und gespeichert.
        /// </summary>
        public ManagementConfiguration CurrentConfig(string managementName, bool createNewSetting)
        {
            // A cache hit returns the same object, so changes made to it by callers persist until
            // another name is requested.
            if (_currentConfig != null && _currentConfig.Name == managementName)
                return _currentConfig;

            if (ManagementConfigurations == null)
                ManagementConfigurations = new List<ManagementConfiguration>();

            // A configuration derived from SqlServer below is not added to
            // ManagementConfigurations and exists only in the cache.
            var config = ManagementConfigurations.FirstOrDefault(mc => mc.Name == managementName);
            if (config == null)
            {
                if (SqlServer == null)
                {
                    // With no SQL-Server entry and createNewSetting false, null is returned and
                    // the cache keeps its previous value.
                    if (createNewSetting)
                    {
                        SqlServer = GetDefaultConfig();
                        Save();
                    }
                    else
                        return null;
                }

                config = ManagementConfiguration.FromSqlServer(SqlServer, managementName);
            }

            _currentConfig = config;
            return _currentConfig;
        }

        [XmlIgnore]
        public List<string> ConfigurationNameList
        {
            get
            {
                // Names are sorted and "Standard" is put first, e.g. entries "B" and "A" give
                // "Standard", "A", "B"; duplicate names are kept.
                var list = ManagementConfigurations.OrderBy(mc => mc.Name).Select(mc => mc.Name).ToList();
                list.Insert(0, "Standard");
                return list;
            }
        }

        [XmlElement("UpdateStage")]
        public string UpdateStage { get; set; }

        SqlServer GetDefaultConfig()
        {
            // The empty credentials still pass through the encrypting setters of SqlServer.
            return new SqlServer
            {
                Server = Globals.Info.CynoDorServerName + "\\CynoDor",
                Database = "CynoDor64_Management",
                IntegratedSecurity = true,
                SqlUserName = "",
                SqlUserPassword = "",
                ConnectTimeout = 15
            };
        }

        public ManagementConfiguration GetConfiguration(string configName)
        {
            // Returns null when the list is null or no entry has exactly that name.
            return ManagementConfigurations?.FirstOrDefault(mc => mc.Name == configName);
        }

        public static AppSettings LoadFromFile(string fileName)
        {
            // A missing, empty or unreadable file gives empty settings with an empty list. Those
            // settings are written to disk only on Save.
            var appSettings = (File.Exists(fileName) ? Deserialize(File.ReadAllText(fileName)) : null)
                ?? new AppSettings { ManagementConfigurations = new List<ManagementConfiguration>() };
            appSettings.FileName = fileName;
            return appSettings;
        }

        public void Refresh()
        {
            // Re-reads the same file, but only these three parts are replaced, so UpdateStage and
            // the cached current configuration keep their values.
            var newSettings = LoadFromFile(FileName);
            SqlServer = newSettings.SqlServer;
            ManagementConfigurations = newSettings.ManagementConfigurations;
            LicenseServer = newSettings.LicenseServer;
        }

        public void Save()
        {
            // Without a file name nothing is written and a message is shown instead.
            if (!string.IsNullOrEmpty(FileName))
            {
                var xml = Serialize();
                if (xml == null) return;
                File.WriteAllText(FileName, xml);
                _hasSavedHandler?.Invoke(this, EventArgs.Empty);
                return;
            }

            Globals.Info.Message.Show(new InfoException("kein Dateiname angegeben"));
        }

        public void DeleteConfigFile()
        {
            InOut.TryDeleteFile(FileName);
        }

        public void SaveCurrentConfig()
        {
            // The "Standard" entry, and any configuration not in the list, is stored by copying
            // its connection data into the SQL-Server entry. A listed configuration is the same
            // object as its list entry, so Save writes it with the list. Needs a prior
            // CurrentConfig call and a non-null SqlServer.
            if (_currentConfig.Name == "Standard" ||
                ManagementConfigurations.All(mc => mc.Name != _currentConfig.Name))
            {
                SqlServer.Database = _currentConfig.Database;
                SqlServer.IntegratedSecurity = _currentConfig.IntegratedSecurity;
                SqlServer.Server = _currentConfig.Server;
                SqlServer.SqlUserName = _currentConfig.SqlUserName;
                SqlServer.SqlUserPassword = _currentConfig.SqlUserPassword;
            }

            Save();
        }


        private string Serialize()
        {
            using (var sw = new StringWriter())
            {
                try
                {
                    // The nested types of AppSettings are passed to the serializer as extra types.
                    var xmlSerializer = _xmlSerializer ?? (_xmlSerializer = new XmlSerializer(typeof(AppSettings), typeof(AppSettings).GetNestedTypes()));
                    xmlSerializer.Serialize(sw, this);
                    return sw.ToString();
                }
                catch (Exception exp)
                {
                    // A failure is logged and null is returned, so Save then leaves the file as it
                    // is and raises no HasSaved.
                    Globals.Info.Protocol.Write(exp);
                }
            }

            return null;
        }

        static AppSettings Deserialize(string xmlstring)
        {
            AppSettings settings = null;

            if (!string.IsNullOrEmpty(xmlstring))
            {
                using (var sr = new StringReader(PrepareXmlString(xmlstring)))
                {
                    using (var xtr = new XmlTextReader(sr))
                    {
                        // With no resolver, external DTDs or entities are not fetched while
                        // reading.
                        xtr.XmlResolver = null;
                        try
                        {
                            var xmlSerializer = _xmlSerializer ?? (_xmlSerializer = new XmlSerializer(typeof(AppSettings),
                                typeof(AppSettings).GetNestedTypes()));
                            settings = (AppSettings)xmlSerializer.Deserialize(xtr);
                        }
                        catch (Exception exp)
                        {
                            // A read failure is logged and null is returned, which LoadFromFile
                            // turns into empty settings.
                            Globals.Info.Protocol.Write(exp);
                        }
                    }
                }
            }

            return settings;
        }

        private static string PrepareXmlString(string xmlstring)
        {
            // XmlSerializer reads bool values only in lower case, so "True" and "False" are
            // lowered first. This is a plain text replacement, so it also changes these words
            // inside any other value.
            return xmlstring.Replace("True", "true")
                .Replace("False", "false");
        }
    }
}
