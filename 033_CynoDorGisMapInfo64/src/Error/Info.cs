/*
 * Turns an exception and its chain of inner exceptions into log text: a method name, source file,
 * line number, type name, a message at one of three detail levels, and a compacted stack trace.
 * GetLineFromStack reduces each stack line to "Class.Method:line", and the lines are joined with
 * "; " across the whole chain, starting with the innermost exception. File name and line number
 * come first from frame 0 of a StackTrace and otherwise from regex matches on the stack trace
 * text. Many helpers catch their own errors and return an empty string, 0 or null instead of
 * throwing.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;

namespace CynoDor.Gis.MapInfo64.Error
{
    public class Info
    {
        public Info(Exception ex)
        {
            Exception = ex;
        }

        public enum StackDetail
        {
            Full, Short, None
        }
        /// <summary>
        /// Follows InnerException recursively and returns the innermost exception; an exception
        /// without an inner one comes back as itself.
        /// </summary>
        public static Exception GetBaseException(Exception ex)    {
            if (ex.InnerException == null)       {
                return ex;
            }            return GetBaseException(ex.InnerException);
        }
        public Exception Exception { get; private set; }

        public string GetSourceFile {
            get         {
                return GetFileName(Exception);
            }        }

        public string GetFunction {
            get         {
                return GetMethod();
            }        }

        public string GetExceptionTyp {
            get         {
                return Exception.GetType().FullName;
            }        }

        public string GetMessage(StackDetail stackDetail)    {
            return GetExMessage(stackDetail);
        }

        public string GetStackTrace {
            get         {
                // TrimStart removes the leading semicolon that appears when the innermost part is
                // empty and the next level prefixes "; "; the space after it stays.
                return GetAllStacktrace(Exception).TrimStart(Convert.ToChar(";"));
            }        }

        private string GetAllStacktrace(Exception ex)   {
            if (ex == null)   {
                return "";
            }            string st = "";
            if (ex.InnerException != null)     {
                st += GetAllStacktrace(ex.InnerException);
            }            else if (ex.StackTrace != null)     {
                st = GetLineFromStack(ex.StackTrace.Split(Environment.NewLine.ToCharArray())[0]);
            }            else     {
                // An innermost exception without a stack trace contributes nothing.
                return "";
            }            if (ex.StackTrace != null)     {
                string[] sa = ex.StackTrace.Split(Environment.NewLine.ToCharArray());
                for (int i = 1; i <= sa.Length - 1; i++)       {
                    st += "; " + GetLineFromStack(sa[i]);
                }            }            return st;
        }

        private string GetExMessage(StackDetail stackDetail)   {
            string msg = Exception.Message;
            if (Exception.InnerException != null)     {
                // Only the innermost message is appended, e.g. "Load failed -> File not found";
                // the messages of any levels in between are left out.
                msg += " -> " + GetInnerExceptionMessage(Exception);
            }            msg += Environment.NewLine;
            msg += "(" + Exception.GetType().FullName + ")" + Environment.NewLine;

            switch (stackDetail)     {
                case StackDetail.Full:
                    // Full adds the method from GetMethod and, when a file name is found, the file
                    // and line, e.g. "In: Ns.Cls.Run (Foo.cs 42)".
                    msg = msg + Environment.NewLine + "In: " + GetMethod();
                    string fileName = GetFileName(Exception);
                    if (fileName != null && !string.IsNullOrEmpty(fileName))             {
                        fileName = string.Format("{0} {1}", fileName, GetFileLineNumber(Exception));
                        msg += " (" + fileName + ")";
                    }                    break;
                case StackDetail.Short:
                    string[] saStackTrace = null;
                    if (GetStackTrace != null)             {
                        // Short splits GetStackTrace on its semicolons, so the entries run
                        // innermost first.
                        saStackTrace = GetStackTrace.Split(';');
                    }                    if (saStackTrace != null && saStackTrace.Length > 0)             {
                        msg += Environment.NewLine + Environment.NewLine + "Stack:" + Environment.NewLine;
                        string strSevere = "";
                        // Walks back from the last entry, keeping the last two and the first two
                        // entries and putting "..." after the second kept one. With six entries
                        // s0..s5 the text is " -> s5 -> s4", a line "...", then " -> s1 -> s0".
                        for (int li = saStackTrace.Length - 1; li >= 0; li += -1)             {
                            string s = saStackTrace[li];
                            if (li < 2 | li >= saStackTrace.Length - 2)             {
                                strSevere = strSevere + " -> " + s.Trim();
                            }                            if (li == saStackTrace.Length - 2)             {
                                strSevere = strSevere + Environment.NewLine + "..." + Environment.NewLine;
                            }                        }                        msg += strSevere;
                    }                    break;
                case StackDetail.None:
                    // None replaces everything built so far, the type line included, with the
                    // outer message alone.
                    msg = Exception.Message + Environment.NewLine;
                    break;
            }

            return msg;
        }

        private string GetInnerExceptionMessage(Exception ex)   {
            while (true)     {
                if (ex.InnerException == null)
                {
                    return ex.Message;
                }                ex = ex.InnerException;
            }        }

        private string GetMethod()
        {
            try
            {
                string strMethod = "";
                try
                {
                    // Prefers the last frame of the exception's trace, the one farthest from the
                    // throw point, and names it by its ReflectedType full name plus the method
                    // name.
                    if (GetLastStackFrame(Exception) != null && GetLastStackFrame(Exception).GetMethod() != null)
                    {
                        MethodBase targetMethod = GetLastStackFrame(Exception).GetMethod();
                        strMethod = targetMethod.ReflectedType.FullName + "." + targetMethod.Name;
                    }
                }
                catch
                {
                    strMethod = "";
                }
                if (!string.IsNullOrEmpty(strMethod))
                {
                    return strMethod;
                }
                // Falls back to TargetSite; an empty result means neither source gave a name.
                try
                {
                    if (Exception.TargetSite != null)
                    {
                        MethodBase targetMethod = Exception.TargetSite;
                        strMethod = targetMethod.ReflectedType.FullName + "." + targetMethod.Name;
                    }
                }
                catch
                {
                    strMethod = "";
                }
                return strMethod;
            }
            catch
            {
                return null;
            }
        }

        private static StackFrame GetLastStackFrame(Exception ex)
        {
            try
            {
                StackTrace t = new StackTrace(ex);
                return t.GetFrame(t.FrameCount - 1);
            }
            catch
            {
                return null;
            }
        }

        private static StackFrame GetFirstStackFrame(Exception ex)
        {
            try
            {
                // pass true to StackTrace to capture file and line information.
                return new StackTrace(ex, true).GetFrame(0);
            }
            catch
            {
                return null;
            }
        }

        private static string GetFileNameFromStack(string stackTrace)
        {
            if (string.IsNullOrEmpty(stackTrace))
            {
                return "";
            }
            try
            {
                // Matches a backslash, a run of letters, digits, dots or underscores, and a colon:
                // in "C:\src\Foo.cs:Zeile 12" that is "\Foo.cs:".
                Regex r = new Regex(@"(\\{1}[_a-zA-Z0-9\.]+\:)");
                var v = r.Match(stackTrace);
                // After the colon is removed the value still begins with a backslash, which
                // GetFileName strips through FileInfo.Name. No match gives an empty string.
                string strFileName = v.Value.Trim().Replace(@"\\", "").Replace(":", "");
                return strFileName;
            }
            catch
            {
                return "";
            }
        }

        private static string GetLineNumberFromStack(string stackTrace)
        {
            try
            {
                // Only text of the form ":Zeile" plus a space and digits is found, e.g. ":Zeile
                // 12" gives "12". Otherwise Value is empty, and a null trace throws inside Match
                // and lands in the catch.
                Regex r = new Regex(@"(\:{1}Zeile [0-9]+)");
                var v = r.Match(stackTrace);
                string strFileLineNumber = v.Value.Replace(":Zeile", "").Trim();
                return strFileLineNumber;
            }
            catch
            {
                return "";
            }
        }


        private static string GetLineFromStack(string stackTrace)   {
            string completeLine = "";
            string[] sa = stackTrace.Split(Environment.NewLine.ToCharArray());
            foreach (string s in sa)
            {
                string s2 = s;
                // Collapsing ".." turns a constructor such as "Ns.Cls..ctor" into "Ns.Cls.ctor",
                // so it splits into clean segments.
                s2 = s2.Replace("..", ".");
                // Takes the text before the parameter list and keeps its last two dotted segments:
                // "   at Ns.Cls.Run(String s) in Foo.cs:Zeile 12" yields "Cls.Run:12".
                string[] sa2 = s2.Split('(')[0].Split('.');
                string className = "";
                if (sa2.Length > 2)             {
                    className += sa2[sa2.Length - 2] + ".";
                }                className += sa2[sa2.Length - 1];
                string fileLine = GetLineNumberFromStack(s2);
                // Each pass overwrites completeLine, so only the last line of a multi-line input
                // survives.
                completeLine = (className + ":" + fileLine);
            }            return completeLine;
        }

        private static string GetFileName(Exception ex)
        {
            try
            {

                StackFrame stackFrame = GetFirstStackFrame(ex);
                string strFileName = (stackFrame != null) ? stackFrame.GetFileName() : "";
                if (string.IsNullOrEmpty(strFileName))
                {
                    // Frame 0 has no file name when no file information is available, so the trace
                    // text is searched instead.
                    strFileName = GetFileNameFromStack(ex.StackTrace);
                }
                if (!string.IsNullOrEmpty(strFileName))
                {
                    strFileName = new FileInfo(strFileName).Name;
                }
                return strFileName;
            }
            catch
            {
                return "";
            }
        }

        private static int GetFileLineNumber(Exception ex)
        {
            try
            {
                StackFrame stackFrame = GetFirstStackFrame(ex);
                int intLineNumber = (stackFrame != null) ? stackFrame.GetFileLineNumber() : 0;
                // A line number below 1 means the frame had no line information, so the trace text
                // is tried next; an empty match makes Convert.ToInt32 throw, and the catch returns
                // 0.
                if (intLineNumber < 1)
                {
                    //// wenn ein Fehler bei einem Stream auftritt, kann die im Stacktrace 
                    //// angegebene Zeilennummer aus dem Stream stammen
                    intLineNumber = Convert.ToInt32(GetLineNumberFromStack(ex.StackTrace));
                }
                return intLineNumber;
            }
            catch
            {
                return 0;
            }
        }
    }
}
