#region using
using System;
using System.IO;
using System.Windows;
using CynoDor.Shared.Error;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Program-wide objects: main window, message display and log.
    /// </summary>
    public class Globals
    {
        static Globals _globals;

        public static Globals GetInfo => _globals ?? (_globals = new Globals());

        public Window Mainwindow { get; set; }

        public Message Message { get; } = new Message();

        public Protocol Protocol { get; } = new Protocol();

        /// <summary>
        /// Folder of the program.
        /// </summary>
        public string AppPath => Path.GetDirectoryName(typeof(Globals).Assembly.Location);
    }
}
