/*
 * Wraps one exception and derives from it the fields Protocol writes to its log line: the bare
 * source file name, the method name, the full type name, a message in three levels of detail, and
 * a condensed stack. File and line are read from frame 0 (the throw point) with debug symbols,
 * falling back to parsing the trace text. The method is read from the trace's last frame, falling
 * back to TargetSite. Most lookups turn their own failures into "", null or 0 rather than
 * throwing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;

namespace CynoDor.Fehler
{
    // wird zum Schreiben des Fehlers in die LogDatei genutzt (siehe Protokoll) 
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Info
    {
        /// <summary>
        /// Selects what GetMessage appends: Full adds method plus file and line, Short adds a
        /// condensed stack, and None returns only the outer message.
        /// </summary>
        public enum StackDetail
        {
            Full,
            Short,
            None
        }

        private readonly Exception _exception;

        public Info(Exception ex)
        {
            _exception = ex;
        }

        /// <summary>
        /// Recurses down InnerException until it reaches the innermost exception, which it returns.
        /// ex itself must not be null.
        /// </summary>
        public static Exception GetBaseException(Exception ex)
        {
            Exception retVal = null;
            if (ex.InnerException != null)
            {
                retVal = GetBaseException(ex.InnerException);
            }
            else
            {
                retVal = ex;
            }
            return retVal;
        }

        public Exception Exception
        {
            get
            {
                return _exception;
            }
        }

        /// <summary>
        /// Only the file name is returned, without its directory; "" when no file can be found.
        /// </summary>
        public string GetSourceFile
        {
            get
            {
                return GetFileName(_exception);
            }
        }

        public string GetFunction
        {
            get
            {
                return GetMethod();
            }
        }

        public string GetExceptionTyp
        {
            get
            {
                return _exception.GetType().FullName;
            }
        }


        public string GetMessage(StackDetail stackDetail)
        {
            return GetExMessage(stackDetail);
        }

        #region " Methoden für den StackTrace "

        /// <summary>
        /// Recomputed on every access, and GetExMessage's Short case reads it twice.
        /// </summary>
        public string GetStackTrace
        {
            get
            {
                return GetAllStacktrace(_exception).TrimStart(';');
            }
        }

        private string GetAllStacktrace(Exception ex)
        {
            if (ex != null)
            {
                string retVal = "";
                if (ex.InnerException != null)
                {
                    // due GetLineFromStack nur bei Aufruf eines EventHandlers die Line der aufgerufenen Resource liefert muss der Letzte eintrag im InnerException geholt werden
                    retVal += GetAllStacktrace(ex.InnerException);                    
                }
                else if (ex.StackTrace != null)
                {
                    retVal = GetLineFromStack(ex.StackTrace.Split(System.Environment.NewLine[0])[0]);
                }
                else
                {
                    return "";
                }

                if (ex.StackTrace != null)
                {
                    string[] stackLines = ex.StackTrace.Split(System.Environment.NewLine[0]);
                    int intLen = stackLines.Length - 1;

                    for (int i = 1; i <= intLen; i++)
                    {
                        retVal += "; " + GetLineFromStack(stackLines[i]);
                    }
                }
                return retVal;
            }
            else
            {
                return "";
            }
        }

        private string GetExMessage(StackDetail stackDetail)
        {
            string[] strStackLines = null;
            string strMsg = _exception.Message;

            if (_exception.InnerException != null)
            {
                // Example: "Save failed -> file missing", where the second part is the innermost
                // exception's message.
                strMsg = strMsg + " -> " + GetInnerExceptionMessage(_exception);
            }
            strMsg = strMsg + System.Environment.NewLine;

            strMsg = strMsg + "(" + _exception.GetType().FullName + ")" + System.Environment.NewLine;


            switch (stackDetail)
            {
                case StackDetail.Full:
                    strMsg = strMsg + System.Environment.NewLine + "In: " + GetMethod();

                    string strClass = GetFileName(_exception);
                    if (strClass != null && strClass != "")
                    {
                        // The line number is 0 when neither symbols nor the trace text give one.
                        strClass = strClass + " " + GetFileLineNumber(_exception).ToString();
                        strMsg = strMsg + " (" + strClass + ")";
                    }
                    break;
                case StackDetail.Short:
                    // Splits the compact stack built by GetStackTrace back into its entries.
                    if (GetStackTrace != null)
                    {
                        strStackLines = GetStackTrace.Split(';');
                    }
                    if (strStackLines != null && strStackLines.Length > 0)
                    {
                        strMsg = strMsg + "\r\n" + "\r\n" + "Stack:" + "\r\n";
                        string strStack = "";
                        for (int istackLines = strStackLines.Length - 1; istackLines >= 0; istackLines += -1)
                        {
                            string strStackLine = strStackLines[istackLines];
                            // Walks from the last entry to the first and keeps only the first two
                            // and last two. Example with six entries e0..e5: " -> e5 -> e4", then
                            // "..." on its own line, then " -> e1 -> e0".
                            if (istackLines < 2 | istackLines >= strStackLines.Length - 2)
                            {
                                strStack = strStack + " -> " + strStackLine.Trim();
                            }
                            if (istackLines == strStackLines.Length - 2)
                            {
                                strStack = strStack + System.Environment.NewLine + "..." + System.Environment.NewLine;
                            }
                        }
                        strMsg = strMsg + strStack;
                    }                    
                    break;
                case StackDetail.None:
                    // Replaces everything built above, so the inner message and the type name are
                    // not included.
                    strMsg = _exception.Message + System.Environment.NewLine;
                    break;
            }

            return strMsg;
        }

        private string GetInnerExceptionMessage(Exception ex)
        {
            if (ex.InnerException == null)
            {
                return ex.Message;
            }
            else
            {
                return GetInnerExceptionMessage(ex.InnerException);
            }
        }

        /// <summary>
        /// The last frame of an exception's trace is the one farthest from the throw point. If that
        /// lookup fails or yields nothing, TargetSite (the throwing method) is used instead.
        /// </summary>
        private string GetMethod()
        {
            try
            {
                string method = "";
                try
                {
                    if (GetLastStackFrame(_exception) != null && GetLastStackFrame(_exception).GetMethod() != null)
                    {
                        // A null ReflectedType throws here; the empty catch then leaves method
                        // empty, so the TargetSite fallback runs.
                        method = GetLastStackFrame(_exception).GetMethod().ReflectedType.FullName + "." + GetLastStackFrame(_exception).GetMethod().Name;
                    }
                }
                catch
                {
                }

                if (string.IsNullOrEmpty(method))
                {
                    try
                    {
                        if (_exception.TargetSite != null)
                        {
                            method = _exception.TargetSite.ReflectedType.FullName + "." + _exception.TargetSite.Name;
                        }
                    }
                    catch
                    {

                    }
                }
                return method;
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        private static StackFrame GetLastStackFrame(Exception ex)
        {
            try
            {
                StackTrace stackTrace = new StackTrace(ex);
                return stackTrace.GetFrame(stackTrace.FrameCount - 1);
            }
            catch (Exception exB)
            {
                return null;
            }
        }

        private static StackFrame GetFirstStackFrame(Exception ex)
        {
            try
            {
                // Passing true requests file and line info. Without debug symbols, the frame's
                // GetFileName returns null, and callers fall back to text parsing.
                StackTrace _StackTrace = new StackTrace(ex, true);
                return _StackTrace.GetFrame(0);
            }
            catch (Exception exB)
            {
                return null;
            }
        }

        private static string GetFileNameFromStack(string valStackTrace)
        {
            if (valStackTrace == null || valStackTrace == "")
            {
                return "";
            }

            string fileName = "";
            try
            {
                // Example: for "...in C:\src\veh_gen.vb:Zeile 210", the first match is
                // "\veh_gen.vb:", because "\src" is followed by a backslash and not a colon. The
                // colon is then removed, and GetFileName reduces the rest to the bare name.
                var regex = new System.Text.RegularExpressions.Regex(@"(\\{1}[_a-zA-Z0-9\.]+\:)");
                Match m = regex.Match(valStackTrace);
                if (m != null)
                {
                    fileName = m.Value.Trim().Replace("\\\\", "").Replace(":", "");
                }
            }
            catch (Exception ex)
            {
            }

            return fileName;
        }

        private static string GetLineNumberFromStack(string stackTrace)
        {
            string strLine = "";
            try
            {
                // Example: ":Zeile 210" yields "210"; without a match, the result is "".
                var regex = new System.Text.RegularExpressions.Regex(@"(\:{1}Zeile [0-9]+)");
                Match m = regex.Match(stackTrace);
                if (m != null)
                {
                    strLine = m.Value.Replace(":Zeile", "").Trim();
                }
            }
            catch (Exception ex)
            {
            }
            return strLine;
        }

        /// <summary>
        /// Example: "at Foo.Bar.Baz(Int32 x) in C:\src\veh_gen.vb:Zeile 210" gives "Bar.Baz:210". A
        /// constructor "Foo.Bar..ctor" first becomes "Foo.Bar.ctor" through the ".." replacement,
        /// and then gives "Bar.ctor:".
        /// </summary>
        private static string GetLineFromStack(string stack)
        {
            // Zeile entspricht veh_gen.vb:Zeile 210 = Klassenname und Zeilennummer

            string stackLine = "";
            string[] strStackLines = Strings.Split(stack, System.Environment.NewLine, -1, CompareMethod.Binary);
            for (int istackLines = 0; istackLines < strStackLines.Length; istackLines++)
            {
                string strStackLine = strStackLines[istackLines];
                strStackLine = strStackLine.Replace("..", ".");
                string[] strClass = strStackLine.Split('(')[0].Split('.');
                string strClassname = "";
                // At most one preceding segment is kept, so the entry has the form "Class.Method"
                // rather than the full namespace path.
                if (strClass.Length > 2)
                {
                    strClassname += strClass[strClass.Length - 2] + ".";
                }
                strClassname += strClass[strClass.Length - 1];

                string strLineNumber = GetLineNumberFromStack(strStackLine);
                stackLine = strClassname + ":" + strLineNumber;
            }

            return stackLine;
        }


        /// <summary>
        /// Uses frame 0's symbol file first, then the trace text, and strips any directory with
        /// FileInfo.Name. Any failure returns "".
        /// </summary>
        private static string GetFileName(Exception ex)
        {
            string strFileName = "";
            try
            {
                StackFrame stackFrame = GetFirstStackFrame(ex);
                if (stackFrame != null)
                {
                    strFileName = stackFrame.GetFileName();
                }

                if (string.IsNullOrEmpty(strFileName))
                {
                    strFileName = GetFileNameFromStack(ex.StackTrace);
                }

                if (! string.IsNullOrEmpty(strFileName))
                {
                    strFileName = new FileInfo(strFileName).Name;
                }
                return strFileName;
            }
            catch (Exception e)
            {
                return "";
            }
        }

        private static int GetFileLineNumber(Exception ex)
        {
            try
            {
                StackFrame stackFrame = GetFirstStackFrame(ex);
                if (stackFrame != null)
                {
                    return stackFrame.GetFileLineNumber();
                }
                else
                {
                    // Without a parsed number, Convert.ToInt32("") throws, and the catch turns
                    // that into 0.
                    return System.Convert.ToInt32(GetLineNumberFromStack(ex.StackTrace));
                }

            }
            catch (Exception e)
            {
                return 0;
            }
        }
        #endregion


    }
}
