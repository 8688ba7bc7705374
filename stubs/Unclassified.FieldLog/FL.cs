// Stand-in for FieldLog's static logger FL (Unclassified.FieldLog): Trace writes the text as a trace message to the
// listeners of System.Diagnostics.Trace (FieldLog's own log files are not rebuilt).
using System.Diagnostics;

namespace Unclassified.FieldLog
{
    public static class FL
    {
        public static void Trace(string text)
        {
            System.Diagnostics.Trace.WriteLine(text, "FieldLog");
        }
    }
}
