/*
 * Appends diagnostic lines to a semicolon-separated Debug.txt in the log folder inherited from
 * ErrorBase. Each line is tagged with date, time, machine, user, a short per-instance ID and an
 * optional category. Both Write and LogCurrentStackTrace end in WriteLogEntry, and the stack-trace
 * path first condenses the current trace into "Function:Line" pairs. Once the file reaches
 * 1,000,000 bytes it is restarted with a header, and any write failure is swallowed.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using CynoDor.Contracts;
using CynoDor.Shared.Tools;

namespace CynoDor.Shared.Error.Base
{
    public class Debug : ErrorBase
    {
        public string InstanceID;

        public Debug(IAppInfo appInfo) : base(appInfo)
        {
            // A three-character tag taken from the hash of a new Guid, with any minus sign
            // removed, lets entries from different Debug instances in the same file be told apart.
            InstanceID = Guid.NewGuid().GetHashCode().ToString().Replace("-", "").Substring(0, 3);
        }

        public Debug(IAppInfo appInfo, string msg) : this(appInfo)
        {
            Write(msg);
        }

        public string ProtocolFile => Path.Combine(LogPath, "Debug.txt");

        public void Write(string message, string category = null)
        {
            WriteLogEntry(message, category);
        }

        private void WriteLogEntry(string message, string category)
        {
            bool doAppend = false;

            if (File.Exists(ProtocolFile))
            {
                var f = new FileInfo(ProtocolFile);
                // Files under 1,000,000 bytes are appended to. A larger or missing file is
                // overwritten from scratch, and the header line below is written again.
                doAppend = f.Length < 1000000;
            }

            try
            {
                using (var writer = new StreamWriter(ProtocolFile, doAppend, Encoding.GetEncoding(1252)))
                {
                    if (!doAppend)
                        writer.WriteLine("Date;Time;Client;Username;Instance;Category;Message");

                    var entry = DateTime.Now.ToShortDateString() + ";" +
                                DateTime.Now.ToString("HH:mm:ss:fff") + ";" +
                                Environment.MachineName + ";" +
                                Environment.UserName + ";" +
                                InstanceID + ";" +
                                category + ";" +
                                message;

                    writer.WriteLine(entry);
                }
            }
            catch
            {
            }
        }

        public void LogCurrentStackTrace()
        {
            var allStacktrace = GetAllStacktrace(Environment.StackTrace);
            Write(allStacktrace);
        }

        private string GetAllStacktrace(string stackTrace)
        {
            string errorMessage = "";
            var stack = stackTrace.Split(new[] { Environment.NewLine }, StringSplitOptions.None);
            // Starting at index 1 skips the first line of Environment.StackTrace, and only frames
            // containing ".vb:" are kept.
            for (int index = 1; index <= stack.Length - 1; ++index)
            {
                if (stack[index].Contains(".vb:"))
                    errorMessage = errorMessage + "; " + this.GetLineFromStack(stack[index]);
            }
            // Each kept frame was prefixed with "; ", so trimming ';' leaves e.g. " Foo.Bar:42;
            // Baz.Run:7", still with its leading space.
            string str = errorMessage.TrimStart(';');
            return str;
        }

        private string GetLineFromStack(string stack)
        {
            string s = "";
            foreach (string line in stack.Split(new[] { Environment.NewLine }, StringSplitOptions.None))
            {
                // For "   bei Foo.Bar() in C:\x.vb:Zeile 42", the text before '(' split on spaces
                // ends in "Foo.Bar", which is joined below with "42" into "Foo.Bar:42".
                string[] strArray = line.Replace("..", ".").Split('(')[0].Split(' ');
                string functionName = strArray[strArray.Length - 1];
                string number = GetLineNumberFromStack(line);
                s = functionName + ":" + number;
            }
            string str = s;
            return str;
        }

        private string GetLineNumberFromStack(string stackTrace)
        {
            string s = "";
            try
            {
                // Matches ":Zeile " followed by digits. With no match, Value is empty, so the
                // returned number is empty too.
                var regex = new Regex(@"(\:{1}Zeile [0-9]+)");
                var match = regex.Match(stackTrace);
                s = match.Value.Replace(":Zeile", "").Trim();
            }
            catch
            {
            }
            string str = s;
            return str;
        }
    }
}
