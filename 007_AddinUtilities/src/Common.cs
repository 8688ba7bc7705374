using System;
using MapInfo.Types;
using Microsoft.Win32;
using System.IO;

namespace AddinUtilities
{
    public static class Common
    {
        public static Uri PathToUri(string uri)
        {
            try
            {
                // RelativeOrAbsolute accepts plain file names as relative URIs; only malformed
                // input returns null. A null argument also throws and yields null.
                return new Uri(uri, UriKind.RelativeOrAbsolute);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the tool directory for the connect.
        /// </summary>
        /// <returns></returns>
        public static string GetToolDirectory(IMapBasicApplication currentApplication)
        {
            // get the current directory
            var toolDir = Path.GetDirectoryName(currentApplication.MbxPath);
            // GetDirectoryName returns null for a root path or null MbxPath, which is passed
            // through unchanged.
            if (toolDir != null)
            {
                // go up one level from the application's directory to get the toolDir
                toolDir = Path.GetFullPath(Path.Combine(toolDir, ".." + Path.DirectorySeparatorChar));
            }

            return toolDir;
        }

        #region LocalAppDataDir

        /// <summary>
        /// Returns the Local App Data Directory for a given MiPro Application Object.
        /// </summary>
        /// <param name="mipro"></param>
        public static string GetLocalAppDataDirForMiPro(IMapInfoPro mipro)
        {
            return mipro.EvalMapBasicCommand("GetFolderPath$(-2)");
        }

        #endregion

        #region SystemInfo

        /// <summary>
        /// Gets the full number (i.e. 12.1.2.1469) for the current application.
        /// </summary>
        /// <param name="pro"></param>
        public static string GetMiProFullVersion(this IMapInfoPro pro)
        {
            return pro.EvalMapBasicCommand("SystemInfo(19)");
        }

        /// <summary>
        /// Returns the major version of the software (i.e. 12.5).
        /// </summary>
        /// <param name="pro"></param>
        public static string GetMiProMajorVersion(this IMapInfoPro pro)
        {
            return pro.EvalMapBasicCommand("SystemInfo(3)");
        }

        /// <summary>
        /// Terminates a running MapBasic application that is loaded by MapInfo Pro.
        /// </summary>
        /// <param name="pro">The MapInfo Pro application object being extended.</param>
        /// <param name="appName">The title of the MapBasic application to be terminated.</param>
        public static void TerminateMapBasicApplication(this IMapInfoPro pro, string appName)
        {
            // The name is quoted but not escaped, so a title containing a double quote breaks the
            // command.
            pro.RunMapBasicCommand(string.Format("terminate application \"{0}\"", appName), false);
        }

        /// <summary>
        /// Shows a Notification in the notification area of MapInfo Pro with the 'MapInfo Marketplace' Title.
        /// </summary>
        /// <param name="pro"></param>
        /// <param name="message"></param>
        /// <param name="duration"></param>
        public static void ShowNotificationInPro(this IMapInfoPro pro, string message, int duration = 10000)
        {
            // Duration is in milliseconds; the default shows the notification for ten seconds.
            NotificationObject not = new NotificationObject() { Message = message, Title = "MapInfo Marketplace", TimeToShow = duration, Type = NotificationType.Info };
            pro.ShowNotification(not);
        }

        #endregion

        #region Language

        /// <summary>
        /// Returns the current system language for the application.
        /// </summary>
        public static string GetCurrentLanguage(this IMapInfoPro pro)
        {
            return pro.EvalMapBasicCommand("SystemInfo(23)");
        }

        #endregion

        #region Registry

        private const string _root = @"Software\MapInfo\MapInfo\Professional";
        private const string _deviceId = "DeviceID";

        public static Guid DeviceId
        {
            get
            {
                Guid deviceID = Guid.Empty;
                // Returns null when the key is missing, an empty string when the key exists but
                // the value is absent or not a string; both end as Guid.Empty.
                string value = GetValue(_deviceId);
                if (value != null)
                    Guid.TryParse(value, out deviceID);
                return deviceID;
            }
            // Stored as the "D" format string, which the getter's Guid.TryParse reads back.
            set => SetValue(_deviceId, value.ToString());
        }

        static string GetValue(string name)
        {
            string value = string.Empty;
            using (var key = Registry.CurrentUser.OpenSubKey(_root, false))
            {
                if (key != null)
                {
                    value = key.GetValue(name) as string;
                    key.Close();
                }
            }
            return value;
        }

        /// <summary>
        /// Failures such as access denied are swallowed, so a set can silently not persist.
        /// </summary>
        static void SetValue(string name, string value)
        {
            try
            {
                // Only writes into an existing key; if the key is absent nothing is stored and no
                // error is raised.
                using (RegistryKey key = Registry.CurrentUser.OpenSubKey(_root, true))
                {
                    key?.SetValue(name, value);
                }
            }
            catch (Exception)
            {
            }
        }

        #endregion
    }
}
