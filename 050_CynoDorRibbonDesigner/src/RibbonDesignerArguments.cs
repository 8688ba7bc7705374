#region using
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using Ookii.CommandLine;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Command line of the designer: an optional ribbon file to open and the culture.
    /// </summary>
    [Description("CynoDor Ribbon Designer")]
    public class RibbonDesignerArguments
    {
        [CommandLineArgument(Position = 0), Alias("f"), Description("Ribbon-Datei (*.Resources.xml), die geöffnet wird.")]
        public string FileName { get; set; }

        [CommandLineArgument(DefaultValue = "de-DE"), Alias("c"), Description("Sprache, z. B. de-DE oder en-US.")]
        public string Culture { get; set; }

        [CommandLineArgument(), Alias("?"), Description("Zeigt diese Hilfe an.")]
        public bool Help { get; set; }

        /// <summary>
        /// The arguments of this start; null without arguments.
        /// </summary>
        public static RibbonDesignerArguments Current { get; private set; }

        /// <summary>
        /// False (after showing the usage) for help or wrong arguments: the program ends. No
        /// arguments: true with null.
        /// </summary>
        public static bool Create(string[] args, out RibbonDesignerArguments arguments)
        {
            arguments = null;
            if (!args.Any())
                return true;
            var parser = new CommandLineParser(typeof(RibbonDesignerArguments));
            parser.ArgumentParsed += (s, e) => e.Cancel = e.Argument.ArgumentName == nameof(Help);
            try
            {
                arguments = Current = parser.Parse(args) as RibbonDesignerArguments;
                if (arguments != null)
                    return true;
            }
            catch (CommandLineArgumentException e)
            {
                Globals.GetInfo.Message.Show(e);
            }
            using (var writer = new StringWriter())
            {
                parser.WriteUsage(writer, 150, new WriteUsageOptions { IncludeAliasInDescription = true, IncludeDefaultValueInDescription = true });
                MessageBox.Show(writer.ToString(), "Ribbon Designer");
            }
            return false;
        }
    }
}
