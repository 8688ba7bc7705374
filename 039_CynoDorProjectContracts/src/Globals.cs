using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using CynoDor.Contracts;
using CynoDor.Project.Contracts.Config;
using CynoDor.Shared.Error;
using CynoDor.Shared.Tools;

namespace CynoDor.Project.Contracts
{
    /// <summary>
    /// Globale Daten einer CynoDor-Anwendung (Pfade, Benutzereinstellungen, Protokoll, Meldungen, Debug).
    /// Anwendungen leiten davon ab und melden ihre Instanz mit <see cref="InitGlobals"/> an; bis dahin liefert
    /// <see cref="Info"/> eine Standardinstanz (C#-Nachfolger von 040 ApplicationInfo.vb).
    /// </summary>
    public class Globals : IAppInfo
    {
        /// <summary>
        /// Art der Anwendung, die die Globals stellt.
        /// </summary>
        public enum AppType
        {
            None,
            Ribbon
        }

        private static Globals _info;

        public static Globals Info => _info ?? (_info = new Globals());

        /// <summary>
        /// Macht die Instanz der Anwendung zu <see cref="Info"/>.
        /// </summary>
        protected static void InitGlobals(Globals globals)
        {
            _info = globals;
        }

        public AppType GlobalsType { get; protected set; }

        #region Paths

        private static Assembly EntryAssembly => Assembly.GetEntryAssembly() ?? typeof(Globals).Assembly;

        public string AppName => EntryAssembly.GetName2();

        public Version AppVersion => EntryAssembly.GetVersion2();

        string IAppInfo.AppVersion => AppVersion.ToString();

        public string AppPath => EntryAssembly.GetDirectoryName();

        public string LogPath => Path.Combine(AppPath, "Log");

        private string _tempPath;
        public string TempPath
        {
            get
            {
                if (string.IsNullOrEmpty(_tempPath))
                {
                    _tempPath = Path.Combine(Path.GetTempPath(), "EVVAZO");
                    Directory.CreateDirectory(_tempPath);
                }
                return _tempPath;
            }
        }

        /// <summary>
        /// Bei einem UNC-Anwendungspfad (\\server\...) der Server, sonst dieser Rechner.
        /// </summary>
        public string CynoDorServerName => AppPath.StartsWith(@"\\") ? AppPath.Substring(2).Split('\\')[0] : Environment.MachineName;

        #endregion

        #region User

        public string ComputerName => Environment.MachineName;

        public string UserName => string.IsNullOrEmpty(UserSettings.LastUser) ? Environment.UserName : UserSettings.LastUser;

        /// <summary>
        /// Vier Buchstaben/Ziffern aus dem SHA-1 von Rechner und Benutzer: gleich für dieselbe Anmeldung.
        /// Eine Anwendung kann ihre eigene setzen (CynoDor.Gis Mix.Data setzt die Session seiner Daten).
        /// </summary>
        public string SessionId
        {
            get => _sessionId ?? new string(Convert.ToBase64String(new SHA1CryptoServiceProvider()
                .ComputeHash(Encoding.UTF8.GetBytes(ComputerName + Environment.UserName))).Where(char.IsLetterOrDigit).Take(4).ToArray()).ToUpper();
            set => _sessionId = value;
        }

        private string _sessionId;

        private UserSettings _userSettings;
        public UserSettings UserSettings => _userSettings ?? (_userSettings = new UserSettings(Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "AGIS", "CynoDor64.ini")));

        #endregion

        #region Protocol

        private Protocol _protocol;
        public Protocol Protocol => _protocol ?? (_protocol = new Protocol(this));

        private Message _message;
        public Message Message => _message ?? (_message = new Message(this));

        protected Debug.Debug _debug;
        public Debug.Debug Debug => _debug ?? (_debug = new Debug.Debug(this, UserSettings.DebugType));

        #endregion
    }
}
