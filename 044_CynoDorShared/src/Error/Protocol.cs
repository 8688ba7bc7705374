using System.Text;
using System.IO;
using System;

namespace CynoDor.Shared.Error
{
	/// <summary>
	///  Protocol of application-related exceptions.
	/// </summary>
	public class Protocol : Base.ErrorBase
	{
		private string _protocolFileName;

		internal string ProtocolFile
		{
			get
			{
				if (string.IsNullOrEmpty(_protocolFileName))
				{
					// Resolved once per instance. GetLogFileName may create the log subfolder as a
					// side effect.
					_protocolFileName = GetLogFileName(LogPath);

				}
				return _protocolFileName;
			}
		}

		/// <summary>
		///  Default constructor.
		/// </summary>
		public Protocol()
		{
		}

		/// <summary>
		///  constructor.
		/// </summary>
		/// <param name="appInfo">CynoDor.Contract.IAppInfo with information being written in the log entry is.</param>
		public Protocol(Contracts.IAppInfo appInfo) : base(appInfo) { }

		/// <summary>
		///  Writes an exception in a log file.
		/// </summary>
		/// <param name="ex">Exception wich shoud be logged.</param>
		public void Write(Exception ex)
		{
			Write(new Base.Info(ex));
		}

		/// <summary>
		///  Writes an info object in a log file.
		/// </summary>
		/// <param name="info">Info object which shoud be logged.</param>
		public void Write(Base.Info info)
		{
			WriteDebug(info);
		}

		private void WriteDebug(Base.Info info)
		{
			// Logging failures are swallowed, so a broken log file never prevents the error from
			// being shown.
			try
			{
				// Each stack line becomes its own semicolon field, so a row can have more columns
				// than the header; only the trailing trace spills over.
				string st = info.GetStackTrace.Replace(Environment.NewLine, ";");
				// Semicolons in the message become commas so they cannot shift the Meldung column.
				string msg = info.GetMessage(Shared.Error.Base.Info.StackDetail.Full).Replace(Environment.NewLine, " - ").Replace(";", ",");
				string msg2 = string.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10}", DateTime.Now.ToShortDateString(), DateTime.Now.ToLongTimeString(),
					ComputerName, SessionId, UserName, AppName,
					info.GetSourceFile, info.GetFunction, info.GetExceptionTyp, msg, st);

				// From 1,000,000 bytes on, the file is overwritten and restarted with a new
				// header, and the old entries are lost.
				bool append = File.Exists(ProtocolFile) && new FileInfo(ProtocolFile).Length < 1000000;
				using (StreamWriter sw = new StreamWriter(ProtocolFile, append, System.Text.Encoding.GetEncoding(1252)))
				{
					if (!append)
					{
						sw.WriteLine("Datum;Uhrzeit;Client;Session;Username;Anwendung;Quelldatei;Funktion;Fehlerart;Meldung;Stacktrace");
					}
					sw.WriteLine(msg2);
				}
			}
			catch
			{ }
		}

		/// <summary>
		/// Logfile namen mit kmplettem Verzeichnis.
		/// </summary>
		/// <param name="path">Pfad im log-Ordner.</param>
		/// <returns>Dateipfad logdatei.</returns>
		public string GetLogFileName2(string path)
		{
			// Layout: path\AppName\AppVersion\AppName.log. The folder is created if it is missing.
			string logDir = Path.Combine(AppName, AppVersion);
			string fileName = string.Format("{0}.log", AppName);
			string logPath = Path.Combine(path, logDir);
			if (!Directory.Exists(logPath)) { Directory.CreateDirectory(logPath); }

			return Path.Combine(logPath, fileName);
		}

		/// <summary>
		/// Logfile namen mit kmplettem Verzeichnis.
		/// </summary>
		/// <param name="path">Pfad im log-Ordner.</param>
		/// <returns>Dateipfad logdatei.</returns>
		public static string GetLogFileName(string path)
		{
			const string LogDirName = "log";
			// Example: "C:\App\Log\" trims to "C:\App\Log", which ends in "\log" ignoring case, so
			// no subfolder is added.
			string logDir = path.TrimEnd(Path.DirectorySeparatorChar);
			if (!logDir.EndsWith(Path.DirectorySeparatorChar + LogDirName, StringComparison.CurrentCultureIgnoreCase))
			{
				string logPath = Path.Combine(path, LogDirName);
				if (!Directory.Exists(logPath)) { Directory.CreateDirectory(logPath); }
				return Path.Combine(logPath, "CynoDor.Debug.dat");

			}
			else
			{
				return Path.Combine(path, "CynoDor.Debug.dat");
			}
		}
	}
}
