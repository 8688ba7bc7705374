/*
 * Holds the application name, version, paths, user, session and machine values shared by the log
 * writers. These are either copied from an IAppInfo or filled lazily from the entry assembly and
 * Environment. Each getter caches its value on first use except AppPath, which asks the entry
 * assembly every time. LogPath also tries to make sure its folder exists.
 */
using System;
using System.IO;
using CynoDor.Contracts;
using CynoDor.Shared.Tools;

namespace CynoDor.Shared.Error.Base
{
    public class ErrorBase : IAppInfo
    {
        private string _appName;
        private string _appVersion;
        private string _logPath;
        private string _userName;
        private string _sessionId;
        private string _computerName;

        public string AppName
        {
            get
            {
                // A null or empty value, whether never set or copied empty from an IAppInfo, falls
                // back to a value read from the entry assembly.
                if (string.IsNullOrEmpty(_appName))
                    _appName = AssemblyInfo.GetEntryAssembly().GetName2();
                return _appName;
            }
        }

        public string AppVersion
        {
            get
            {
                if (string.IsNullOrEmpty(_appVersion))
                    _appVersion = AssemblyInfo.GetEntryAssembly().GetFileVersion();
                return _appVersion;
            }
        }

        public string AppPath
        {
            get
            {
                var appPath = AssemblyInfo.GetEntryAssembly().GetDirectoryName();
                return appPath;
            }
        }

        public string LogPath
        {
            get
            {
                if (!string.IsNullOrEmpty(_logPath))
                    return _logPath;

                // Defaults to a "Log" folder beside the entry assembly. A failure to create it is
                // ignored, so the path is returned even if the folder does not exist.
                _logPath = Path.Combine(AppPath, "Log");

                try
                {
                    if (!Directory.Exists(_logPath))
                        Directory.CreateDirectory(_logPath);
                }
                catch (Exception)
                {
                    //  egal
                }

                return _logPath;
            }
        }

        public string UserName
        {
            get
            {
                if (string.IsNullOrEmpty(_userName))
                    _userName = Environment.UserName;
                return _userName;
            }
        }

        public string SessionId
        {
            get
            {
                // There is no fallback source, so without a session supplied through IAppInfo this
                // is always empty.
                if (string.IsNullOrEmpty(_sessionId))
                    _sessionId = "";
                return _sessionId;
            }
        }

        public string ComputerName
        {
            get
            {
                if (string.IsNullOrEmpty(_computerName))
                    _computerName = Environment.MachineName;
                return _computerName;
            }
        }

        internal ErrorBase()
        {
        }

        internal ErrorBase(IAppInfo appInfo)
        {
            _appName = appInfo.AppName;
            _logPath = appInfo.LogPath;
            _appVersion = appInfo.AppVersion;
            _userName = appInfo.UserName;
            _sessionId = appInfo.SessionId;
            _computerName = appInfo.ComputerName;

            // Goes through the LogPath getter, so an empty supplied path becomes AppPath\Log.
            // Unlike in the getter, a creation failure here is not caught and propagates out of
            // the constructor.
            if (!Directory.Exists(LogPath))
                Directory.CreateDirectory(LogPath);
        }
    }
}
