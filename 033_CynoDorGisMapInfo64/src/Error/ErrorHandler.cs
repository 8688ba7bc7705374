/*
 * RibbonControlException prefixes an inner error's message with the add-in and control names.
 * ErrorHandler wraps exceptions in an Info, which Show also displays in short form, and hands it
 * to Protocol.Write.
 */
using System;
using CynoDor.Gis.MapInfo64;

namespace CynoDor.Gis.MapInfo64.Error
{
    public class RibbonControlException : Exception
    {
        /// <summary>
        /// innerException must be non-null, since its Message is read while building the text; a
        /// null control only blanks the control name.
        /// </summary>
        public RibbonControlException(string addInName, Serializer.BaseControl control, Exception innerException) : base($"AddIn {addInName} - Control {control?.Name} --> {innerException.Message}", innerException)
        {

        }

        public RibbonControlException(string addInName, string controlName, Exception innerException) : base($"AddIn {addInName} - Control {controlName} --> {innerException.Message}", innerException)
        {

        }
    }

    public class ErrorHandler
    {
        public static void Show(Exception ex)
        {
            Info info = new Info(ex);
            System.Windows.MessageBox.Show(info.GetMessage(Info.StackDetail.Short));
            Write(info);
        }

        public static void Write(Exception ex)
        {
            Write(new Info(ex));
        }

        public static void Write(Info info)
        {
            Protocol.Write(info);
        }

        public static void WriteDebug(string value, string category, MapInfoGis gis = null)
        {
            Console.WriteLine(value);
        }
    }
}
