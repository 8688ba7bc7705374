using System;
using System.ComponentModel;
using System.Management;

namespace CynoDor.Shared
{
    /// <summary>
    /// Information about the operating system
    /// </summary>
    public class OsInfo
    {
        #region Public properties

        /// <summary>
        /// The caption of the operating system
        /// </summary>
        public string Caption { get; set; }

        /// <summary>
        /// The name of the operating system
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// The version of the operating system
        /// </summary>
        public string Version { get; set; }

        /// <summary>
        /// The code set of the operating system
        /// </summary>
        public int CodeSet { get; set; }

        /// <summary>
        /// Country code of the OS
        /// </summary>
        public int CountryCode { get; set; }

        /// <summary>
        /// The description of the operating system
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// The architecture of the operating system
        /// </summary>
        public string OSArchitecture { get; set; }

        /// <summary>
        /// The language of the operating system
        /// </summary>
        public string OSLanguage { get; set; }

        /// <summary>
        /// The windows directory
        /// </summary>
        public string WindowsDirectory { get; set; }

        #endregion

        #region Constructor

        /// <summary>
        /// Creates a new instance of <see cref="OsInfo"/>
        /// </summary>
        public OsInfo()
        {
            // Any failure while querying WMI is swallowed, so the caller gets an instance whose
            // strings stay null and whose integers stay 0 instead of an exception.
            try
            {
                ManagementClass mc = new ManagementClass("Win32_OperatingSystem");
                var myCollection = mc.GetInstances();
                // If several instances are returned, each one overwrites the values set by the one
                // before.
                foreach (ManagementObject o in myCollection)
                {
                    foreach (PropertyData p in o.Properties)
                    {
                        // A property whose Value is null throws on ToString; the catch leaves only
                        // that property unset and goes on with the next one.
                        try
                        {
                            // Names are compared in lower case, so the casing WMI reports does not
                            // matter.
                            switch (p.Name.ToLower())
                            {
                                case "caption":
                                    this.Caption = p.Value.ToString();
                                    break;
                                case "name":
                                    this.Name = p.Value.ToString();
                                    break;
                                case "version":
                                    this.Version = p.Value.ToString();
                                    break;
                                case "codeset":
                                    this.CodeSet = GetPropertyValue(p.Value.ToString());
                                    break;
                                case "countrycode":
                                    this.CountryCode = GetPropertyValue(p.Value.ToString());
                                    break;
                                case "description":
                                    this.Description = p.Value.ToString();
                                    break;
                                case "osarchitecture":
                                    this.OSArchitecture = p.Value.ToString();
                                    break;
                                case "oslanguage":
                                    this.OSLanguage = p.Value.ToString();
                                    break;
                                case "windowsdirectory":
                                    this.WindowsDirectory = p.Value.ToString();
                                    break;
                                default:
                                    break;
                            }
                        }
                        catch
                        {
                        }
                    }
                }
            }
            catch
            {
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Converts a string value to an integer value
        /// </summary>
        /// <param name="value">The string value to convert</param>
        /// <returns>The converted integer value</returns>
        private int GetPropertyValue(string value)
        {
            // TryParse leaves rt at 0 when parsing fails, so "1252" gives 1252 while "abc" or an
            // empty string gives 0, the same as an unset value.
            int rt = 0;
            int.TryParse(value, out rt);
            return rt;
        }

        #endregion
    }
}
