/*
 * Finds the operating system's name and version: the constructor first reads WMI
 * Win32_OperatingSystem, then, when the version is empty or starts with "10.", rebuilds both from
 * the CurrentVersion registry values. Any exception there replaces the name with
 * Environment.OSVersion and empties the version.
 */
using System;
using System.Management;
using Microsoft.Win32;

namespace CynoDor.Shared.Tools {
	/// <summary>
	/// OS Info Klasse
	/// </summary>
	public class OsInfo {
		public OsInfo() {
			try {
				GetWmiVersion();

				if (OsVersion == "" || OsVersion.StartsWith("10.")) // Windows 10
				{
					OsFullName = Registry.RegistryRead(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion",
						"ProductName", OsFullName);

					var releaseId   = Registry.RegistryRead(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion",
						@"ReleaseId", "");

					var currentBuild = Registry.RegistryRead(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion",
							@"CurrentBuild", OsVersion);

					var ubr = Registry.RegistryRead(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion",
							@"UBR", "");


					// For example, releaseId "2009", build "19045" and UBR "1234" give "2009
					// (Build 19045.1234)".
					OsVersion = string.Format("{0} (Build {1}.{2})", releaseId, currentBuild, ubr);
				}
			} catch{
				OsFullName = Environment.OSVersion.VersionString;
				OsVersion = "";
			}
		}
		private void GetWmiVersion() {
			try {
				ManagementClass mc = new ManagementClass("Win32_OperatingSystem");
				ManagementObjectCollection moc = mc.GetInstances();
				foreach (ManagementObject mo in moc) {
					foreach (var prp in mo.Properties) {
						switch (prp.Name) {
							case "Name":
								// The WMI Name value holds parts separated by '|'; only the first
								// is kept.
								OsFullName =  prp.Value.ToString().Split('|')[0];
								break;
							case "Version":
								OsVersion = prp.Value.ToString();
								break;
						}
					}
				}
			} catch (ManagementException) { }
			
		}
		public string OsFullName { get; set; }

		public string OsVersion { get; set; }

	}
}
