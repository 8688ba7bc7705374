/*
 * Fills the operating-system name and version once, in the constructor. WMI's
 * Win32_OperatingSystem is read first, and the registry fills in a missing name. When the version
 * is missing or starts with "10.", it is rebuilt from the release id, build and update revision.
 * Any exception on the way leaves the framework's OS version string as the name and an empty
 * version.
 */
using System;
using System.Management;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Liefert Informationen über das installierte Betriebsystem.
    /// </summary>
    public class OsInfo
    {
        public OsInfo()
        {
            try
            {
                GetWmiVersion();

                if (string.IsNullOrWhiteSpace(OsFullName))
                {
                    OsFullName = Registry.RegistryRead(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName", OsFullName);
                }

                // The WMI version is replaced here. For example, ReleaseId 2009, CurrentBuild
                // 19045 and UBR 3803 give "2009 (Build 19045.3803)".
                if (string.IsNullOrWhiteSpace(OsVersion) || OsVersion.StartsWith("10."))
                {
                    var releaseId = Registry.RegistryRead(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ReleaseId", "");
                    var cBuildVersion = Registry.RegistryRead(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "CurrentBuild", OsVersion);
                    var updateVersion = Registry.RegistryRead(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "UBR", "");

                    OsVersion = releaseId + " (Build " + cBuildVersion + "." + updateVersion +")";
                }
            }
            catch
            {
                OsFullName = Environment.OSVersion.VersionString;
                OsVersion = "";
            }
        }

        /// <summary>
        /// Every returned instance is read, and a later one overwrites an earlier one. A
        /// ManagementException leaves the properties unset so the constructor's registry fallbacks
        /// run; other exceptions reach the constructor's catch.
        /// </summary>
        private void GetWmiVersion()
        {
            try
            {
                ManagementClass mc = new ManagementClass("Win32_OperatingSystem");
                foreach (ManagementObject mo in mc.GetInstances())
                {
                    foreach (var prop in mo.Properties)
                    {
                        switch(prop.Name)
                        {
                            case "Name":
                                // Only the text before the first '|' is kept, with "Microsoft "
                                // removed; "Microsoft Windows 10 Pro|..." becomes "Windows 10
                                // Pro".
                                OsFullName = prop.Value.ToString().Split(new [] { '|' })[0].Replace("Microsoft ", "");
                                break;
                            case "Version":
                                OsVersion = prop.Value.ToString();
                                break;
                        }
                    }
                }
            }
            catch (ManagementException)
            {
                
            }
        }

        /// <summary>
        /// Gibt das aktuelle Betriebsystem im Klartext z.B. Windows XP
        /// </summary>
        public string OsFullName { get; set; }


        /// <summary>
        /// Gibt die aktuelle Version des Betriebsystem im Klartext z.B. Microsoft Windows XP
        /// </summary>
        public string OsVersion { get; set; }
    }
}
