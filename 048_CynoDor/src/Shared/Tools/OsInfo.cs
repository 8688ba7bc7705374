using System;
using System.Management;

namespace CynoDor.Shared.Tools
{
  /// <summary>
  /// Liefert das Betriebssystem
  /// </summary>
  public class OsInfo
  {
    /// <summary>
    /// Konstruktor, füllt die Betriebssystem-Properties entsprechend
    /// </summary>
    public OsInfo()
    {
      // WMI values come first. For version 10.x, or when WMI gave an empty version, they are
      // replaced with values from the registry. Any exception falls back to Environment.OSVersion
      // with an empty version.
      try
      {
        this.GetWmiVersion();
        // Versions other than 10.x keep the WMI values unchanged.
        if (!(this.OsVersion == "") && !this.OsVersion.StartsWith("10."))
          return;
        this.OsFullName = Registry.RegistryRead("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", "ProductName", this.OsFullName);
        string releaseId = Registry.RegistryRead("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", "ReleaseId", "");
        string currentBuild = Registry.RegistryRead("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", "CurrentBuild", this.OsVersion);
        string ubr = Registry.RegistryRead("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion", "UBR", "");
        // Example: ReleaseId 1909, CurrentBuild 18363 and UBR 1234 give 1909 (Build 18363.1234).
        this.OsVersion = string.Format("{0} (Build {1}.{2})", releaseId, currentBuild, ubr);
      }
      catch
      {
        this.OsFullName = Environment.OSVersion.VersionString;
        this.OsVersion = "";
      }
    }

    /// <summary>
    /// Ruft die Betriebssystemversion auf und speichert die Daten in den Properties OsFullName und OsVersion
    /// </summary>
    private void GetWmiVersion()
    {
      try
      {
        foreach (ManagementBaseObject instance in new ManagementClass("Win32_OperatingSystem").GetInstances())
        {
          foreach (PropertyData property in instance.Properties)
          {
            string name = property.Name;
            if (!(name == "Name"))
            {
              if (name == "Version")
              {
                this.OsVersion = property.Value.ToString();
              }
            }
            else
            {
              // The WMI Name joins the caption and the install paths with '|'. Only the caption is
              // kept.
              this.OsFullName = property.Value.ToString().Split('|')[0];
            }
          }
        }
      }
      catch (ManagementException ex)
      {
      }
    }

    /// <summary>
    /// Gibt das Betriebssystem inkl. der Edition mit zurück.
    /// </summary>
    public string OsFullName { get; set; }

    /// <summary>
    /// Version des Betriebssystems.
    /// </summary>
    public string OsVersion { get; set; }
  }
}
