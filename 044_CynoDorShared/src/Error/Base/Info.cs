/*
 * Turns a caught exception into readable text for developers or users: the wrapped exception's
 * message, type, method, source file, line number and a condensed call chain. GetMessage picks how
 * much detail to add through StackDetail. The Full level reads method, file and line from
 * StackFrame objects. The Short level builds on GetStackTrace, which walks to the innermost
 * exception and shortens each raw stack line to Class.Method:line. Where the runtime gives no file
 * or line data, the code falls back to pattern matching on the StackTrace text, and lookups that
 * fail are caught and yield an empty string, zero or null instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;

namespace CynoDor.Shared.Error.Base
{
    public class Info
    {
        /// <summary>
        /// Int-backed, so Full, Short and None are 0, 1 and 2; GetMessage switches on it to choose
        /// how much stack text to add.
        /// </summary>
        public  enum StackDetail : int
        { Full, //Full Stackdetails for developer
            Short, //short Stackdetails for user
            None, //None

        }

        public Info( Exception ex)
        {
            Exception = ex;


        }

        /// <summary>
        /// Follows InnerException recursively and returns the deepest exception, or ex itself when
        /// it has no inner one; it uses no instance state.
        /// </summary>
        public static Exception GetBaseException( Exception ex)
        {
            if (ex.InnerException == null)
            {
                return ex;
            }
            else
            {
                return GetBaseException(ex.InnerException);
            }
        }

        public Exception Exception { get; private set; }

        
        /// <summary>
        /// File name only, without directories, taken from the throw-point frame of the wrapped
        /// exception itself, not its inner ones; empty when neither frame data nor the trace text
        /// yields one.
        /// </summary>
        public string GetSourceFile
        {
            get
            {
                return GetFileName(Exception);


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
                return Exception.GetType().FullName;
            }
        }

        public string GetMessage( StackDetail stackDetail)
        {

            return GetExMessage(stackDetail);
        }

        public string GetStackTrace
        {
            get
            {
                // The leading ';' is trimmed because, when the innermost exception has no trace,
                // the outer exceptions' lines start the text with "; ".
                return GetAllStacktrace(Exception).TrimStart(Convert.ToChar( ";"));

            }
        }

        /// <summary>
        /// Recurses to the innermost exception first, so its frames come first and each outer
        /// exception's lines follow, all joined by "; ". An innermost exception without a
        /// StackTrace returns "", and its outer exceptions still append their lines.
        /// </summary>
        private string GetAllStacktrace( Exception ex)
        {
            if (ex == null) { return ""; }

            string strrtn = "";

            if (ex.InnerException != null)
            {
                strrtn += GetAllStacktrace(ex.InnerException);
            }
            else
            {
                if (ex.StackTrace != null)
                {

                    strrtn = GetLineFromStack(ex.StackTrace.Split(Environment.NewLine.ToCharArray())[0]);
                }
                else
                {
                    return "";
                }
            }

            if (ex.StackTrace != null)
            {
                String[] arrStack = ex.StackTrace.Split(Environment.NewLine.ToCharArray());
                for (int i = 1; i <= arrStack.Length - 1; i++)
                {
                    strrtn += "; " + GetLineFromStack(arrStack[i]);
                }
            }
            return strrtn;
        }

        /// <summary>
        /// Builds the outer message, then " -&gt; " and the innermost message if there is an inner
        /// exception, then the outer type name in brackets. The detail level then appends frame
        /// data, or for None replaces all of it with the bare message.
        /// </summary>
        private string GetExMessage( StackDetail stackDetail)
        {
            string strMessage = "";
            
                strMessage = Exception.Message;


                if (Exception.InnerException != null)
                {
                    strMessage += " -> " + GetInnerExceptionMessage(Exception);

                }


                strMessage += Environment.NewLine;

                strMessage += "(" + Exception.GetType().FullName + ")" + Environment.NewLine;

                switch (stackDetail)
                {
                    case StackDetail.Full:
                        //Full Stackdetails for developer

                        strMessage += Environment.NewLine + "In: " + GetMethod();

                        string strFileAndLine = GetFileName(Exception);
                        if (strFileAndLine != null && !string.IsNullOrEmpty(strFileAndLine))
                        {
                            strFileAndLine = strFileAndLine + " " + GetFileLineNumber(Exception);
                            strMessage = strMessage + " (" + strFileAndLine + ")";
                        }

                        break;

                    case StackDetail.Short:
                        //Full short Stackdetails for User

                        string[] arrStack = null;
                        if (GetStackTrace != null)
                        {
                            // Split on ';' because GetStackTrace joins its entries with "; ".
                            arrStack = GetStackTrace.Split(";".ToCharArray());
                        }

                        // Split always yields at least one entry, so the "Stack:" header is added
                        // whenever this branch runs.
                        if (arrStack != null && arrStack.Length > 0)
                        {
                            strMessage = strMessage + Environment.NewLine + Environment.NewLine + "Stack:" + Environment.NewLine;
                            string strAllStack = "";
                            // Walks backwards so the outermost frames print first, and keeps only
                            // the last two and first two entries. Example with 6 entries: indices
                            // 5 and 4, then a "..." line, then 1 and 0. With 3 entries all are
                            // kept, and "..." still follows index 1.
                            for (int i = arrStack.Length - 1; i >= 0; i += -1)
                            {
                                string element = arrStack[i];
                                

                                if (i < 2 | i >= arrStack.Length - 2)
                                {
                                    strAllStack = strAllStack + " -> " + element.Trim();
                                    
                                }
                                if (i == arrStack.Length - 2)
                                {
                                    strAllStack = strAllStack + Environment.NewLine + "..." + Environment.NewLine;
                                }

                               
                            }

                            strMessage = strMessage + strAllStack;

                        }
                        break;

                    case StackDetail.None:

                        // Assigns rather than appends, dropping the inner message and type line
                        // built above.
                        strMessage = Exception.Message + Environment.NewLine;
                        break;
                }
            
            return strMessage;
            
        }

        private string GetInnerExceptionMessage( Exception ex)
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
        /// Prefers the last frame of the exception's trace, the outermost method the exception
        /// passed through, and falls back to TargetSite, the method that threw, when that gives
        /// nothing; returns "" if both fail.
        /// </summary>
        private string GetMethod()
        {
            try
            {
                string strMethod = "";

                try
                {
                    if (GetLastStackFrame(Exception) != null)
                    {
                        if (GetLastStackFrame(Exception).GetMethod() != null)
                        {
                            MethodBase method = GetLastStackFrame(Exception).GetMethod();
                            strMethod = method.ReflectedType.FullName + "." + method.Name;
                        }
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

                try
                {
                    if (Exception.TargetSite != null)
                    {
                        MethodBase method = Exception.TargetSite;
                        strMethod = method.ReflectedType.FullName + "." + method.Name;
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
        private static StackFrame GetLastStackFrame( Exception ex)
        {
            try
            {

                StackTrace stackTrace = new StackTrace(ex);
                // Any failure while building the trace or reading the frame yields null, which
                // GetMethod tests for.
                return stackTrace.GetFrame(stackTrace.FrameCount - 1);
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
                // true asks for file and line data, which exists only when debug symbols are
                // available; frame 0 is where the exception was thrown.
                StackTrace stackTrace = new StackTrace(ex, true);
                return stackTrace.GetFrame(0);
            }
            catch
            {
                return null;
            }
        }

        private static string GetFileNameFromStack(string valStackTrace)
        {
            if (string.IsNullOrEmpty(valStackTrace)) { return ""; }

            try
            {
                
                // Matches a backslash, a run of letters, digits, '_' or '.', then ':', e.g.
                // "\File.cs:" in "C:\src\File.cs:Zeile 42"; "\src" fails because a backslash
                // follows it, and no match gives "".
                Regex regexPath = new Regex(@"(\\{1}[_a-zA-Z0-9\.]+\:)"); // Find filename 

                return regexPath.Match(valStackTrace).Value.Trim().Replace(@"\\", "").Replace(":", "");

            }
            catch
            {
                return "";
            }
        }

        private static string GetLineNumberFromStack( string stackTrace)
        {
            try
            {
                // Expects ":Zeile" followed by digits, so ":Zeile 42" gives "42"; no match gives
                // "", and a null trace makes Match throw, which is caught as "".
                Regex regexLine = new Regex(@"(\:{1}Zeile [0-9]+)"); // Find LineNumber 


                return regexLine.Match(stackTrace).Value.Replace(":Zeile", "").Trim();


            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// Example: "   at Ns.Cls.Method(Int32 a) in C:\src\File.cs:Zeile 42" is cut at '(', split
        /// on '.' to keep Cls and Method, and becomes "Cls.Method:42"; without a line part it
        /// yields "Cls.Method:". If the input holds several lines, only the last one's result is
        /// returned.
        /// </summary>
        private static string GetLineFromStack(string stack)
        {

            string strRtn = "";
            string[] stackArray = stack.Split(Environment.NewLine.ToCharArray());


            foreach (var item in stackArray)
            {
                // Collapses "..", as in a constructor name such as Cls..ctor, so the '.' split
                // below does not produce an empty segment.
                string s = item.Replace("..", ".");
                string[] items = s.Split("(".ToCharArray())[0].Split(Convert.ToChar("."));
                string part1 = "";
                if (items.Length > 2)
                {
                    part1 = items[items.Length - 2] + ".";
                }
                part1 += items[items.Length - 1];
                string part2 = GetLineNumberFromStack(s);

                strRtn = part1 + ":" + part2;
            }

            return strRtn;
        }

        /// <summary>
        /// Tries the frame's file first and falls back to the trace text; FileInfo.Name then drops
        /// any directory part, e.g. C:\src\File.cs becomes File.cs.
        /// </summary>
        private static string GetFileName( Exception ex)
        {
            try
            {

                StackFrame stackFrame = GetFirstStackFrame(ex);


                string fileName = stackFrame == null ? "" : stackFrame.GetFileName();
                if (string.IsNullOrEmpty(fileName))
                {
                    //fileName auslesen falls kompiliert
                    fileName = GetFileNameFromStack(ex.StackTrace);
                }

                //only filename, no path!
                if (!string.IsNullOrEmpty(fileName))
                {
                    fileName = new FileInfo(fileName).Name;
                }

                return fileName;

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

                int lineNumber = stackFrame == null ? 0 : stackFrame.GetFileLineNumber();

                // Frames without symbols report 0, so the number is read from the trace text
                // instead; an empty result makes Convert.ToInt32 throw FormatException, which is
                // caught and returned as 0.
                if (lineNumber < 1)
                {
                    //Linenumber auslesen falls kompiliert
                    lineNumber = Convert.ToInt32(GetLineNumberFromStack(ex.StackTrace));
                }

                return lineNumber;


            }
            catch
            {
                return 0;
            }

        }

    }


}
