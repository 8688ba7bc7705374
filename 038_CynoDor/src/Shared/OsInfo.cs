using System;

using System.Management;

namespace CynoDor.Shared
{
    /// <summary>
    /// Snapshot of Win32_OperatingSystem taken once, in the constructor. Any property that is
    /// missing or fails to read keeps its default: null for strings, 0 for the integers.
    /// </summary>
    public class OsInfo
    {
        #region public properties

        /// <summary>
        /// Gets and sets the Operating System caption
        /// </summary>
        public string Caption { get; set; }

        /// <summary>
        /// Gets and sets the system name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets and sets the system version
        /// </summary>
        public string Version { get; set; }

        /// <summary>
        /// Gets and sets the code Set
        /// </summary>
        public int CodeSet { get; set; }

        /// <summary>
        /// Gets and sets the country code
        /// </summary>
        public int CountryCode { get; set; }

        /// <summary>
        /// Gets and sets the operating system description
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Gets and sets the Operating system archtecgture
        /// </summary>
        public string OSArchitecture { get; set; }

        /// <summary>
        /// Gets and sets the Operating system language
        /// </summary>
        public string OSLanguage { get; set; }

        /// <summary>
        /// Gets and sets the windows directory
        /// </summary>
        public string WindowsDirectory { get; set; }
        #endregion

        #region construction
        public OsInfo()
        {
            // WMI failures are swallowed, so construction never throws. Callers must expect null
            // strings when the query fails.
            try
            {
                var mc = new ManagementClass("Win32_OperatingSystem");
                // If several instances are returned, later values overwrite earlier ones.
                foreach (ManagementObject objManagementObject in mc.GetInstances())
                {
                    foreach (PropertyData property in objManagementObject.Properties)
                    {

                        // A property whose Value is null makes ToString throw. That property is
                        // skipped and the loop continues with the rest.
                        try
                        {
                            // Names are lowercased, so matching is case-insensitive. Properties
                            // not listed below are ignored.
                            switch (property.Name.ToLower())
                            {
                                case "caption":
                                    Caption = property.Value.ToString();
                                    break;
                                case "name":
                                    Name = property.Value.ToString();
                                    break;
                                case "version":
                                    Version = property.Value.ToString();
                                    break;
                                case "codeset":
                                    // WMI delivers CodeSet as text. Non-numeric text ends up as 0.
                                    CodeSet = GetPropertyValue(property.Value.ToString());
                                    break;
                                case "countrycode":
                                    CountryCode = GetPropertyValue(property.Value.ToString());
                                    break;
                                case "description":
                                    Description = property.Value.ToString();
                                    break;
                                case "osarchitecture":
                                    OSArchitecture = property.Value.ToString();
                                    break;
                                case "oslanguage":
                                    OSLanguage = property.Value.ToString();
                                    break;
                                case "windowsdirectory":
                                    WindowsDirectory = property.Value.ToString();
                                    break;
                            }
                        }
                        catch { 
                        }

                    }
                }

            }
            catch
            {
            }

        }




        #endregion

        #region private methods
        /// <summary>
        /// Parses an integer and falls back to 0 rather than throwing, e.g. "1252" gives 1252 and
        /// "abc" gives 0.
        /// </summary>
        private int GetPropertyValue(string value)
        {
            int i = 0;
            // TryParse sets i to 0 on failure, so its bool result is not needed.
            int.TryParse(value, out i);
            return i;
        }
        #endregion
    }
}
