/*
 * Writes semicolon-separated trace lines to Debug.txt in the log folder that ErrorBase provides.
 * Every Write overload ends in WriteLogEntry, which tags each line with date, time, machine, user,
 * a short per-instance ID and a category. LogCurrentStackTrace condenses the current call stack to
 * function:line pairs for .vb frames and then writes that text through the same path.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace CynoDor.Shared.Error.Base
{
	/// <summary>
	/// Debug traces, usualy active for DEBUG Configuration .
	/// </summary>
	public class Debug : ErrorBase
	{
		#region Membervariables

		public string InstanceID = "";

		#endregion Membervariables

		#region Constructor

		/// <summary>
		/// Constructor with transfer of the assembly object.
		/// </summary>
		/// <param name="appInfo">Assembly with informations of the assembly which is traced</param>
		public Debug(Contracts.IAppInfo appInfo): base(appInfo)
		{
			// Short tag that tells apart lines from different Debug instances in one file: the
			// Guid's hash code as text, with the minus sign dropped, cut to its first three
			// characters, e.g. -123456789 gives "123".
			this.InstanceID = System.Guid.NewGuid().GetHashCode().ToString().Replace("-", "").Substring(0, 3);
		}

		public Debug(Contracts.IAppInfo appInfo, string msg): this(appInfo)

		{
			// Logs the message at once with a null category, so the Category column of that line
			// stays empty.
			this.Write(msg);
		}
		#endregion Constructor

		public string ProtocolFile
		{
			get
			{
				// LogPath comes from ErrorBase and creates the Log folder on first use, so the
				// directory exists before the writer opens this file.
				return Path.Combine(LogPath, "Debug.txt");
			}
		}

		/// <summary>
		/// Writes the exception's message (CynoDor.Gis notes warnings so).
		/// </summary>
		public void Write(Exception ex, string category)
		{
			this.Write(ex.Message, category);
		}

		public virtual void Write(string message, string category = null)
		{
			WriteLogEntry(message, category);
		}

		#region Methoden

		protected void WriteLogEntry(string message, string category)
		{
			bool append = false;
			if (File.Exists(ProtocolFile))
			{
				FileInfo fi = new FileInfo(ProtocolFile);
				// Appends only while the file is below 1,000,000 bytes; a missing or larger file
				// is overwritten and restarted with the header row, which keeps the log near 1 MB.
				append = fi.Length < 1000000;
			}
			// Any failure to open or write the file is swallowed by the empty catch, so tracing
			// never throws to the caller.
			try
			{
				using (StreamWriter sw = new StreamWriter(ProtocolFile, append, Encoding.GetEncoding(1252)))
				{
					if (!append)
					{
						sw.WriteLine("Date;Time;Client;Username;Instance;Category;Message");
					}
					string msg2 = string.Format("{0};{1};{2};{3};{4};{5};{6}", DateTime.Now.ToShortDateString(), DateTime.Now.ToString("HH:mm:ss:fff"),
						Environment.MachineName, Environment.UserName, InstanceID, category, message);
					sw.WriteLine(msg2);
				}
			}
			catch { }

		}


		/// <summary>
		///  Writes the current stack trace to the log.
		/// </summary>
		public void LogCurrentStackTrace()
		{
			string st = GetAllStacktrace(Environment.StackTrace);
			this.Write(st);
		}

		private string GetAllStacktrace(string stackTrace)
		{
			string st = "";
			string[] locations = stackTrace.Split(new[] { Environment.NewLine }, StringSplitOptions.None);

			// Index 0 is skipped, and only frames whose text contains ".vb:" are kept. Each kept
			// frame adds "; func:line", and TrimStart removes only the first ';', leaving a
			// leading space, e.g. " Cls.Load:12; Cls.Init:30".
			for (int i = 1; i <= locations.Length - 1; i++)
			{
				if (locations[i].Contains(".vb:"))
				{
					st = st + "; " + GetLineFromStack(locations[i]);
				}
			}
			return st.TrimStart(';');

		}

		private string GetLineFromStack(string stack)
		{
			string strSource = "";

			// The caller passes a single frame, so this loop runs once and strSource holds that
			// frame's result.
			foreach (string locationPart in stack.Split(new[] { Environment.NewLine }, StringSplitOptions.None))
			{
				// Suche der Klasse und Funktion
				string[] rawNames = locationPart.Replace("..", ".").Split('(')[0].Split(' ');
				// The text before '(' is split on spaces and the last token is kept, e.g. "   at
				// Ns.Cls.Run(Int32 x) in C:\a.vb:Zeile 12" gives "Ns.Cls.Run"; ".." is collapsed
				// first, so constructor frames read "Cls.ctor".
				string funcName = rawNames[rawNames.Length - 1];

				// suche der Linienummer
				string line = GetLineNumberFromStack(locationPart);

				strSource = funcName + ":" + line;
			}
			return strSource;
		}

		private string GetLineNumberFromStack(string stackTrace)
		{
			string lineNum = "";

			try
			{
				// Matches ":Zeile" followed by digits; with no match, Value is empty and an empty
				// line number is returned.
				Regex regex = new Regex(@"(\:{1}Zeile [0-9]+)");

				lineNum = regex.Match(stackTrace).Value.Replace(":Zeile", "").Trim();
			}
			catch { }

			return lineNum;
		}

		#endregion Methoden
	}
}
