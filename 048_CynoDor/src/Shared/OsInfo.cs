/*
 * Captures operating-system details from WMI's Win32_OperatingSystem class when constructed. The
 * constructor walks every property of every returned instance and matches names case-insensitively
 * against the nine fields it keeps. It copies the values as strings and parses two of them to
 * integers. All failures are swallowed, so any property that cannot be read keeps its default of
 * null or 0 instead of stopping construction.
 */
using System;
using System.Management;

namespace CynoDor.Shared
{
    public class OsInfo
    {
        public string Caption { get; set; }

        public string Name { get; set; }

        public string Version { get; set; }

        public int CodeSet { get; set; }

        public int CountryCode { get; set; }

        public string Description { get; set; }

        public string OSArchitecture { get; set; }

        public string OSLanguage { get; set; }

        public string WindowsDirectory { get; set; }

        public OsInfo()
        {
            try
            {
                // If the WMI query itself fails, for example off Windows or without access, the
                // outer catch leaves every property at its default.
                ManagementClass managementClass = new ManagementClass("Win32_OperatingSystem");
                ManagementObjectCollection managementObjectCollection = managementClass.GetInstances();
                // When more than one instance is returned, later instances overwrite values taken
                // from earlier ones.
                foreach (ManagementObject managementObject in managementObjectCollection)
                {
                    foreach (PropertyData pData in managementObject.Properties)
                    {
                        // Per-property guard. A null Value makes ToString throw, and this catch
                        // skips only that property, leaving its field unchanged, and moves on to
                        // the next one.
                        try
                        {
                            // Lowercasing makes the match independent of WMI's casing, so
                            // "OSArchitecture" becomes "osarchitecture".
                            var propertyName = pData.Name.ToLower();
                            switch (propertyName)
                            {
                                case "caption":
                                    Caption = pData.Value.ToString();
                                    break;
                                case "name":
                                    Name = pData.Value.ToString();
                                    break;
                                case "version":
                                    Version = pData.Value.ToString();
                                    break;
                                case "codeset":
                                    // Numeric properties pass through their string form so that
                                    // GetPropertyValue can parse them.
                                    CodeSet = GetPropertyValue(pData.Value.ToString());
                                    break;
                                case "countrycode":
                                    CountryCode = GetPropertyValue(pData.Value.ToString());
                                    break;
                                case "description":
                                    Description = pData.Value.ToString();
                                    break;
                                case "osarchitecture":
                                    OSArchitecture = pData.Value.ToString();
                                    break;
                                case "oslanguage":
                                    OSLanguage = pData.Value.ToString();
                                    break;
                                case "windowsdirectory":
                                    WindowsDirectory = pData.Value.ToString();
                                    break;
                                default:
                                    break;
                            }
                        }
                        catch
                        {
                            // Ignore
                        }
                    }
                }
            }
            catch
            {
                // Ignore
            }
        }

        private int GetPropertyValue(string value)
        {
            int number = 0;
            // TryParse sets number to 0 on failure, so "437" gives 437 while "abc" or "" give 0.
            // The ignored bool makes no difference to the result.
            int.TryParse(value, out number);
            return number;
        }
    }
}
