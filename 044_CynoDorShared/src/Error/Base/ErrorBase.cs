using System;
using System.IO;
using CynoDor.Contracts;
using CynoDor.Shared.Tools;

namespace CynoDor.Shared.Error.Base
{
	/// <summary>
	///  Class with general information for the applications error logging.
	/// </summary>
	public class ErrorBase : IAppInfo
	{
		#region Membervariables

		/// <summary>
		///  Application name
		/// </summary>
		private string _appName;

		/// <summary>
		///  Version of the program
		/// </summary>
		private string _appVersion;

		/// <summary>
		///  Log path in which the application is saved errors.
		/// </summary>
		private string _logPath;

		/// <summary>
		///  Windows username
		/// </summary>
		private string _userName;

		/// <summary>
		///  Terminal server sessions ID
		/// </summary>
		private string _sessionId;

		/// <summary>
		///  Computer name
		/// </summary>
		private string _computerName;

		#endregion Membervariables

		#region Properties

		/// <summary>
		/// Application name
		/// </summary>
		public string AppName
		{
			get
			{
				// Values are cached in fields. An empty string counts as unset and is looked up
				// again on the next access.
				if (String.IsNullOrEmpty(_appName))
				{
					_appName = AssemblyInfo.GetEntryAssembly().GetName2();
				}
				return _appName;
			}
		}

		/// <summary>
		///  Version of the program
		/// </summary>
		public string AppVersion
		{
			get
			{
				if (String.IsNullOrEmpty(_appVersion))
				{
					_appVersion = AssemblyInfo.GetEntryAssembly().GetVersion();
				}
				return _appVersion;
			}
		}

		/// <summary>
		///  Application execution path
		/// </summary>
		public string AppPath
		{
			get
			{
				// Not cached; it is read from the entry assembly on every access.
				return AssemblyInfo.GetEntryAssembly().GetDirectoryName();
			}
		}

		/// <summary>
		///  Upper directory of the log file
		/// </summary>
		public string LogPath
		{
			get
			{
				// Reading this property creates the folder on first access.
				if (string.IsNullOrEmpty(_logPath))
				{
					_logPath = Path.Combine(AppPath, "Log");
					if (!Directory.Exists(_logPath))
					{
						Directory.CreateDirectory(_logPath);
					}
				}
				return _logPath;
			}
		}

		/// <summary>
		/// Windows user name
		/// </summary>
		public string UserName
		{
			get
			{
				if (String.IsNullOrEmpty(_userName))
				{
					_userName = Environment.UserName;
				}
				return _userName;
			}
		}

		/// <summary>
		/// Terminal server session ID
		/// </summary>
		public string SessionId
		{
			get
			{
				if (String.IsNullOrEmpty(_sessionId))
				{
					// Never read from the system here, so it stays empty unless it is passed in
					// through IAppInfo.
					_sessionId = "";
				}
				return _sessionId;
			}
		}

		/// <summary>
		/// Computer name
		/// </summary>
		public string ComputerName
		{
			get
			{
				if (String.IsNullOrEmpty(_computerName))
				{
					_computerName = Environment.MachineName;
				}
				return _computerName;
			}
		}

		#endregion Properties

		#region Constructor

		/// <summary>
		/// Default constructor. 
		/// </summary>
		internal ErrorBase() { }

		/// <summary>
		/// Constructor with application information. 
		/// </summary>
		internal ErrorBase(IAppInfo appInfo)
		{
			// Plain copies of appInfo's values. Null or empty ones are filled lazily by the
			// getters above.
			_appName = appInfo.AppName;
			_logPath = appInfo.LogPath;
			_appVersion = appInfo.AppVersion;
			_userName = appInfo.UserName;
			_sessionId = appInfo.SessionId;
			_computerName = appInfo.ComputerName;

			// Log path may not be created (str.)
			if (!Directory.Exists(LogPath))
			{
				// LogPath returns the caller's path when one was given, so that folder is created
				// here if it is missing.
				Directory.CreateDirectory(LogPath);
			}
		}

		#endregion Constructor
	}
}
