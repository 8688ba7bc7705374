/*
 * Collects operating-system details from WMI when an instance is constructed. It enumerates the
 * instances of the Win32_OperatingSystem class and copies nine properties, matched by lower-cased
 * name, into the public properties. Strings are taken with ToString, and the code set and country
 * code are parsed to int. Failures are swallowed at two levels. A property whose read fails keeps
 * its default, and a failed query leaves every value at null or 0, so callers cannot tell an
 * absent value from a failed query.
 */
using System;
using System.Management;

namespace CynoDor.Shared
{
    /// <summary>
    /// Ermittelt Windows-Betriebssystem-Informationen
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class OsInfo
    {
        /// <summary>
        /// Beschriftung
        /// </summary>
        public string Caption { get; set; }
        /// <summary>
        /// Name
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Version
        /// </summary>
        public string Version { get; set; }
        /// <summary>
        /// Codeset
        /// Opertaing System Codeset being used (e.g., the code page), as defined by the American National Standards Institute (ANSI)
        /// </summary>
        public int CodeSet { get; set; }
        /// <summary>
        /// Countrycode
        /// </summary>
        public int CountryCode { get; set; }
        /// <summary>
        /// Beschreibung
        /// </summary>
        public string Description { get; set; }
        /// <summary>
        /// 32 oder 64-Bit
        /// </summary>
        public string OSArchitecture { get; set; }
        /// <summary>
        /// Sprache
        /// </summary>
        public string OSLanguage { get; set; }
        /// <summary>
        /// Windows-Verzeichnis
        /// </summary>
        public string WindowsDirectory { get; set; }

        /// <summary>
        /// All work happens in the constructor, so each new instance runs a fresh WMI query and
        /// blocks until the enumeration finishes.
        /// </summary>
        public OsInfo()
        {
            // Catches errors from creating the class, running the query and enumerating it; in
            // that case every property keeps its default.
            try
            {
                // Get Queryable Object for Operating System
                using (var managementClass = new ManagementClass("Win32_OperatingSystem"))
                {
                    // GetInstances returns all operating-system instances and the loop processes
                    // each of them, so with more than one instance the last one's values win.
                    using (var objectCollection = managementClass.GetInstances())
                    {
                        using (var managementObjectEnumerator = objectCollection.GetEnumerator())
                        {
                            while (managementObjectEnumerator.MoveNext())
                            {
                                // Walks every property of the current instance, not only the nine
                                // used; other names fall through the switch without effect.
                                var properties = managementObjectEnumerator.Current.Properties.GetEnumerator();
                                {
                                    while (properties.MoveNext())
                                    {
                                        var property = properties.Current;
                                        // Guards each property on its own. A null Value makes
                                        // ToString throw NullReferenceException, which is
                                        // swallowed, so that property keeps its earlier value and
                                        // the loop moves on to the next property.
                                        try
                                        {
                                            //Hinweis: durch switch-case besser weil Vergleich von Strings schneller geht
                                            string name = property.Name.ToLower();

                                            switch (name)
                                            {
                                                case "caption":
                                                    {
                                                        Caption = property.Value.ToString();
                                                        break;
                                                    }
                                                case "name":
                                                    {
                                                        Name = property.Value.ToString();
                                                        break;
                                                    }
                                                case "version":
                                                    {
                                                        Version = property.Value.ToString();
                                                        break;
                                                    }
                                                case "codeset":
                                                    {
                                                        // The code set arrives as text such as "1252" and
                                                        // becomes 1252; text that is not an integer becomes
                                                        // 0.
                                                        CodeSet = GetPropertyValue(property.Value.ToString());
                                                        break;
                                                    }
                                                case "countrycode":
                                                    {
                                                        CountryCode = GetPropertyValue(property.Value.ToString());
                                                        break;
                                                    }
                                                case "description":
                                                    {
                                                        Description = property.Value.ToString();
                                                        break;
                                                    }
                                                case "osarchitecture":
                                                    {
                                                        OSArchitecture = property.Value.ToString();
                                                        break;
                                                    }
                                                case "oslanguage":
                                                    {
                                                        OSLanguage = property.Value.ToString();
                                                        break;
                                                    }
                                                case "windowsdirectory":
                                                    {
                                                        WindowsDirectory = property.Value.ToString();
                                                        break;
                                                    }
                                            }
                                        }
                                        catch
                                        {
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// int.TryParse sets intValue to 0 when parsing fails, so null, empty, out-of-range and
        /// non-numeric text all return 0. For example, "49" gives 49 and "x" gives 0.
        /// </summary>
        private int GetPropertyValue(string value)
        {
            int intValue = 0;
            int.TryParse(value, out intValue);
            return intValue;
        }
    }
}
