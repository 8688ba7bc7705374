/*
 * Takes a snapshot of operating system details once, in the constructor, from the WMI class
 * Win32_OperatingSystem. Each returned instance's properties are matched by lower-cased name onto
 * the public properties; CodeSet and CountryCode go through an integer parse, the rest are stored
 * as strings. Any failure, whether of the WMI query or of a single property, is swallowed, so
 * properties that could not be read keep their defaults of null or 0.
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
                var mc = new ManagementClass("Win32_OperatingSystem");
                var moc = mc.GetInstances();
                // If several instances come back, later ones overwrite values set by earlier ones,
                // so the last one wins.
                foreach (var o in moc)
                {
                    foreach (var p in o.Properties)
                    {
                        try
                        {
                            // Lower-casing the WMI name makes the match case-insensitive, and
                            // names not listed are skipped. A null p.Value throws on ToString, and
                            // the inner catch then skips only that property.
                            switch (p.Name.ToLower())
                            {
                                case "caption":
                                    Caption = p.Value.ToString();
                                    break;
                                case "name":
                                    Name = p.Value.ToString();
                                    break;
                                case "version":
                                    Version = p.Value.ToString();
                                    break;
                                case "codeset":
                                    CodeSet = GetPropertyValue(p.Value.ToString());
                                    break;
                                case "countrycode":
                                    CountryCode = GetPropertyValue(p.Value.ToString());
                                    break;
                                case "description":
                                    Description = p.Value.ToString();
                                    break;
                                case "osarchitecture":
                                    OSArchitecture = p.Value.ToString();
                                    break;
                                case "oslanguage":
                                    OSLanguage = p.Value.ToString();
                                    break;
                                case "windowsdirectory":
                                    WindowsDirectory = p.Value.ToString();
                                    break;
                            }
                        }
                        catch
                        {
                            // ignored
                        }
                    }
                }
            }
            catch (Exception)
            {
                // ignored
            }
        }

        /// <summary>
        /// Gives 0 for text that is not an integer, because TryParse sets result to 0 on failure;
        /// for example "42" gives 42, while "" or "abc" gives 0.
        /// </summary>
        private int GetPropertyValue(string value)
        {
            var result = 0;
            int.TryParse(value, out result);
            return result;
        }
    }
}
