/*
 * Wraps one exception and turns it into readable diagnostics: the message together with its
 * innermost inner message, the exception type, the method, source file and line, and a condensed
 * stack trace. When debug information is missing, file names and line numbers fall back to regex
 * parsing of the textual StackTrace, which looks for a backslash-prefixed file name and a ':Zeile
 * <digits>' marker. GetMessage picks one of three detail levels through StackDetail. GetStackTrace
 * walks the inner-exception chain from the innermost outward and joins shortened
 * 'Type.Method:line' entries with '; '. Several helpers swallow their own exceptions and return an
 * empty string, 0 or null instead.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;

namespace CynoDor.Shared.Error.Base
{
	public class Info
	{
		/// <summary>
		/// Every instance member dereferences Exception, so the wrapped exception must not be null.
		/// </summary>
		public Info(Exception valEx)
		{
			Exception = valEx;
		}

		/// <summary>
		/// Follows InnerException recursively and returns the deepest exception, or valEx itself
		/// when it has no inner exception; valEx must not be null.
		/// </summary>
		public static Exception GetBaseException(Exception valEx)
		{
			Exception returnValue;

			//Die Innerexceptions bis zur innersten durchsteigen
			if (valEx.InnerException == null)
			{
				returnValue = valEx;
			}
			else
			{
				returnValue = GetBaseException(valEx.InnerException);
			}

			return returnValue;
		}

		public Exception Exception { get; private set; }

		public string GetSourceFile
		{
			get
			{
				string returnValue;

				returnValue = GetFileName(Exception);

				return returnValue;
			}
		}

		public string GetFunction
		{
			get
			{
				string returnValue;

				returnValue = GetMethod();

				return returnValue;
			}
		}

		public string GetExceptionTyp
		{
			get
			{
				string returnValue;

				returnValue = Exception.GetType().FullName;

				return returnValue;
			}
		}

		public string GetMessage(StackDetail valStackDetail)
		{
			string returnValue;

			returnValue = GetExMessage(valStackDetail);

			return returnValue;
		}

		public string GetStackTrace
		{
			get
			{
				string returnValue;

				// The joined text starts with '; ' when the innermost part produced no text, so
				// the leading separator is trimmed before returning.
				returnValue = GetAllStacktrace(Exception);

				//Beginnendes ";" ausfiltern bzw. abschneiden
				returnValue = returnValue.TrimStart(Convert.ToChar(";"));

				return returnValue;
			}
		}

		/// <summary>
		/// Recursion puts the innermost exception first: its first stack line is parsed, then for
		/// it and each outer level the lines from the second onward are appended with '; '. An
		/// exception with neither an inner exception nor a stack trace contributes an empty string.
		/// </summary>
		private string GetAllStacktrace(Exception valEx)
		{
			string returnValue;
			string sLine;
			string[] sStack;

			if (valEx == null)
			{
				returnValue = "";
			}
			else
			{
				sLine = "";

				//Vorhandene Exception holen
				if (valEx.InnerException != null)
				{
					//Es ist eine weitere Exception vorhanden, diese einlesen
					sLine = sLine + GetAllStacktrace(valEx.InnerException);
				}
				else if (valEx.StackTrace != null)
				{
					//Es ist keine weitere Exception vorhanden, daher den ersten Eintrag im Stack holen, welcher in einer lesbaren Form vorliegt
					sLine = GetLineFromStack(valEx.StackTrace.Split(Environment.NewLine.ToCharArray())[0]);
				}
				else
				{
					return "";
				}

				//Den restlichen Stack lesbar als String zusammenbauen, falls der Stack vorhanden ist
				if (valEx.StackTrace != null)
				{
					sStack = valEx.StackTrace.Split(Environment.NewLine.ToCharArray());

					for (int i = 1; i <= sStack.Length - 1; i++)
					{
						sLine = sLine + "; " + GetLineFromStack(sStack[i]);
					}
				}

				returnValue = sLine;
			}

			return returnValue;
		}

		private string GetExMessage(StackDetail valStackDetail)
		{
			string returnValue;
			string sFileName;
			string sLine;
			string[] sStack;

			returnValue = Exception.Message;

			//Falls eine Innerexception vorhanden ist, diese ebenfalls mit in der Fehlermldung einlesen
			if (Exception.InnerException != null)
			{
				// Only the deepest inner message is added, not the intermediate ones.
				returnValue += " -> " + GetInnerExceptionMessage(Exception);
			}

			returnValue += Environment.NewLine;

			//Fehlerursache angeben
			returnValue += "(" + Exception.GetType().FullName + ")" + Environment.NewLine;

			//Falls die Funktion zum Einlesen der Fehlermeldung mit "Full" aufgerufen wurde, auch noch die Methode, die Datei und die Fehlerzeile auslesen und anhängen
			switch (valStackDetail)
			{
				case StackDetail.Full:
					//Den Ort des Fehlers angeben
					returnValue += Environment.NewLine + "In: " + GetMethod();

					sFileName = GetFileName(Exception);
					// Full appends method, file and line, for example 'In: NS.Type.Run (Worker.cs
					// 42)'. The parenthesised part is skipped when no file name can be found.
					if (sFileName != null && !string.IsNullOrEmpty(sFileName))
					{
						sFileName += " " + GetFileLineNumber(Exception);

						returnValue += " (" + sFileName + ")";
					}
					break;
				case StackDetail.Short:
					//Stack in ein Stringarray kopieren
					sStack = null;
					if (GetStackTrace != null)
					{
						sStack = GetStackTrace.Split(";".ToCharArray());
					}

					if (sStack != null)
					{
						if (sStack.Length > 0)
						{
							//Die ersten 2 und letzten 2 Stack-Einträge anzeigen (wichtig z.B. bei UnitTests)
							returnValue += Environment.NewLine + Environment.NewLine + "Stack:" + Environment.NewLine;

							sFileName = "";
							// Walks the entries backwards and keeps only the last two and the
							// first two. For five entries e0..e4 the text is ' -> e4 -> e3', a
							// '...' line, then ' -> e1 -> e0'; with four or fewer entries every
							// one appears.
							for (int i = sStack.Length - 1; i >= 0; i--)
							{
								sLine = sStack[i];

								if (i < 2 | i >= sStack.Length - 2) sFileName += " -> " + sLine.Trim();

								if (i == sStack.Length - 2)
								{
									sFileName += Environment.NewLine + "..." + Environment.NewLine;
								}
							}

							returnValue += sFileName;
						}
					}
					break;
				case StackDetail.None:
					// None replaces everything built so far, dropping the inner message and the
					// type line.
					returnValue = Exception.Message + Environment.NewLine;
					break;
			}

			return returnValue;
		}

		private string GetInnerExceptionMessage(Exception valEx)
		{
			string returnValue;

			//Die Innerexceptions durchsteigen
			while (true)
			{
				if (valEx.InnerException == null)
				{
					break;
				}
				else
				{
					valEx = valEx.InnerException;
				}
			}

			returnValue = valEx.Message;

			return returnValue;
		}

		private string GetMethod()
		{
			string returnValue;
			MethodBase oMethodBase;

			try
			{
				returnValue = "";

				try
				{
					// The method comes from the frame with the highest index, the outermost frame
					// recorded in the exception's trace. A null ReflectedType throws and is
					// caught, which leads to the TargetSite fallback.
					if (GetLastStackFrame(Exception) != null)
					{
						if (GetLastStackFrame(Exception).GetMethod() != null)
						{
							oMethodBase = GetLastStackFrame(Exception).GetMethod();
							returnValue = oMethodBase.ReflectedType.FullName + "." + oMethodBase.Name;
						}
					}
				}
				catch
				{
					returnValue = "";
				}

				if (string.IsNullOrEmpty(returnValue))
				{
					try
					{
						if (Exception.TargetSite != null)
						{
							oMethodBase = Exception.TargetSite;
							returnValue = oMethodBase.ReflectedType.FullName + "." + oMethodBase.Name;
						}
					}
					catch
					{
						returnValue = "";
					}
				}

				return returnValue;
			}
			catch
			{
				return null;
			}
		}

		private static StackFrame GetLastStackFrame(Exception valEx)
		{
			StackTrace oStackTr;
			StackFrame returnValue;

			//Function returns the last Stackframe

			try
			{
				oStackTr = new StackTrace(valEx);
				returnValue = oStackTr.GetFrame(oStackTr.FrameCount - 1);

				return returnValue;
			}
			catch
			{
				return null;
			}
		}

		private static StackFrame GetFirstStackFrame(Exception exc)
		{
			StackTrace oStackTr;
			StackFrame returnValue;

			//Function returns the first Stackframe

			try
			{
				// Frame 0 is where the exception was thrown. Passing true captures file and line
				// information when symbols are available.
				oStackTr = new StackTrace(exc, true);
				returnValue = oStackTr.GetFrame(0);

				return returnValue;
			}
			catch
			{
				return null;
			}
		}

		private static string GetFileNameFromStack(string valStackTrace)
		{
			string returnValue;

			if (string.IsNullOrEmpty(valStackTrace))
			{
				returnValue = "";
			}
			else
			{
				try
				{
					Regex rx = new Regex(@"(\\{1}[_a-zA-Z0-9\.]+\:)");
					Match match = rx.Match(valStackTrace);
					// Returns the first backslash-prefixed name ending in a colon, with colons
					// removed. An empty trace or no match gives an empty string.
					returnValue = match.Value.Trim().Replace(@"\\", "").Replace(":", "");
				}
				catch
				{
					returnValue = "";
				}
			}

			return returnValue;
		}

		private static string GetLineNumberFromStack(string stackTrace)
		{
			//Return value
			string returnValue;

			try
			{
				// Returns only the digits after ':Zeile', or an empty string when the marker is
				// absent.
				Regex rx = new Regex(@"(\:{1}Zeile [0-9]+)");

				Match match = rx.Match(stackTrace);
				returnValue = match.Value.Replace(":Zeile", "").Trim();
			}
			catch
			{
				returnValue = "";
			}

			return returnValue;
		}

		private static string GetLineFromStack(string valStack)
		{
			string returnValue;
			string sLine = "";
			string sCleanLine;
			string sNameSpace;
			string sLineNum;
			string[] sStack;

			// Keeps only the last two dot-separated parts before '(' plus the line number, so '
			// at A.B.C.Run(String s) in x.cs:Zeile 42' yields 'C.Run:42'. When the input holds
			// several lines, only the last one is returned.
			foreach (string sEntry in valStack.Split(Environment.NewLine.ToCharArray()))
			{
				//Mehrfach vorhandene Punkte entfernen
				sCleanLine = sEntry.Replace("..", ".");

				//Nameenspace und Methodenname aus der Zeile ziehen
				sStack = sCleanLine.Split('(')[0].Split(Convert.ToChar("."));

				sNameSpace = "";
				if (sStack.Length > 2)
				{
					sNameSpace += sStack[sStack.Length - 2] + ".";
				}
				sNameSpace += sStack[sStack.Length - 1];

				//Fehlerzeilennummer ziehen
				sLineNum = GetLineNumberFromStack(sCleanLine);

				sLine = sNameSpace + ":" + sLineNum;
			}

			returnValue = sLine;

			return returnValue;
		}

		private static string GetFileName(Exception exc)
		{
			StackFrame stackFrame;
			string returnValue;

			try
			{
				stackFrame = GetFirstStackFrame(exc);
				if (stackFrame == null)
				{
					returnValue = "";
				}
				else
				{
					returnValue = stackFrame.GetFileName();
				}

				if (string.IsNullOrEmpty(returnValue))
				{
					returnValue = GetFileNameFromStack(exc.StackTrace);
				}

				if (!string.IsNullOrEmpty(returnValue))
				{
					// FileInfo.Name strips the directory so only the file name remains; an invalid
					// path throws and yields an empty string.
					returnValue = new FileInfo(returnValue).Name;
				}

				return returnValue;
			}
			catch
			{
				return "";
			}
		}

		private static int GetFileLineNumber(Exception exc)
		{
			StackFrame stackFrame;
			int returnValue;

			try
			{
				stackFrame = GetFirstStackFrame(exc);
				if (stackFrame == null)
				{
					returnValue = 0;
				}
				else
				{
					returnValue = stackFrame.GetFileLineNumber();
				}
				// A line number below 1 means there is no symbol information, so the text is
				// parsed instead. An empty parse makes Convert.ToInt32 throw, and the method then
				// returns 0.
				if (returnValue < 1)
				{
					returnValue = Convert.ToInt32(GetLineNumberFromStack(exc.StackTrace));
				}

				return returnValue;
			}
			catch
			{
				return 0;
			}
		}

		/// <summary>
		/// Sets how much location detail GetMessage adds: Full gives method, file and line, Short
		/// gives an abridged stack, and None gives the bare message.
		/// </summary>
		public enum StackDetail
		{
			Full = 0,
			Short = 1,
			None = 2
		}
	}
}
