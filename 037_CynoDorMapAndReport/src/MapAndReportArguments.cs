/*
 * Defines the command-line options and turns an argument array into an instance with
 * Ookii.CommandLine. Template path and output folder are required positional arguments; the rest
 * are named options with short aliases, and nullable options stay null when omitted, so the caller
 * can tell them from explicit values. Parse errors are reported, and any run that yields no
 * instance, including a help request, ends by showing the generated usage text in a message box.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using CynoDor.MapAndReport.Tools;
using Ookii.CommandLine;

namespace CynoDor.MapAndReport
{
#pragma warning disable 1591
  /// <summary>
  /// These Description texts, here and on each property, are what the usage text displays.
  /// </summary>
  [Description("CynoDor Map&Report")]
  internal class MapAndReportArguments
  {
    [CommandLineArgument(Position = 0, IsRequired = true), Alias("t"), Description("Das RDLC-Template.")]
    public string TemplatePath { get; set; }

    [CommandLineArgument(Position = 1, IsRequired = true), Alias("o"), Description("Das Ausgabeverzeichnis.")]
    public string OutputFolder { get; set; }

    [CommandLineArgument(), Alias("f"), Description("Dateiname. Beliebinge Kombinationen von Text und den folgenden Schlüsselwörtern. Unterordner werden automatisch angelegt, wenn '\\' enthalten ist. [#Name#: TemplateName; #Timestamp#: Zeitstempel; #Col1#: Spalte '1';#ColSpaltenName#: Spalte 'Spaltenname']")]
    public string FilePattern { get; set; }

    [CommandLineArgument(), Alias("i"), Description("Auflösung in Dpi.")]
    public int? Dpi { get; set; }

    [CommandLineArgument(), Alias("c"), Description("Selektionsmenge zentrieren.")]
    public bool? CenterReport { get; set; }

    [CommandLineArgument(), Alias("m"), Description("Für jedes selektierte Objekt ein eigenes Formular.")]
    public bool? MultiReport { get; set; }

    [CommandLineArgument(), Alias("v"), Description("Key Value für Prompts.")]
    public Dictionary<string, string> Values { get; set; }

    [CommandLineArgument(), Alias("q"), Description("Quiet.")]
    public bool? Quiet { get; set; }

    [CommandLineArgument(), Alias("d"), Description("Debug.")]
    public bool? Debug { get; set; }

    [CommandLineArgument(), Alias("?"), Description("Zeigt diese Hilfe an.")]
    public bool Help { get; set; }

    /// <summary>
    /// Returns null for an empty array, after a parse error, or when Help cancels parsing; the
    /// caller treats null as no usable arguments.
    /// </summary>
    public static MapAndReportArguments Create(string[] args)
    {
      if (args.Any() == false)
        return null;

      var parser = new CommandLineParser(typeof (MapAndReportArguments));
      // The handler is attached before Parse so that Help is seen while arguments are still being
      // processed.
      parser.ArgumentParsed += CommandLineParser_ArgumentParsed;
      try
      {
        var options = parser.Parse(args) as MapAndReportArguments;
        if (options != null)
          return options;
      }
      catch (CommandLineArgumentException e)
      {
        ErrorHandler.Show(e);
      }

      var b = new StringBuilder();
      var w = new StringWriter(b);
      var usageWriter = new WriteUsageOptions
      {
        IncludeDefaultValueInDescription = true,
        IncludeAliasInDescription = true
      };
      // Usage lines wrap at 150 characters and list default values and aliases in each
      // description.
      parser.WriteUsage(w, 150, usageWriter);
      MessageBox.Show(b.ToString());
      w.Close();

      return null;
    }

    private static void CommandLineParser_ArgumentParsed(object sender, ArgumentParsedEventArgs e)
    {
      // If the --help argument was given, cancel all further argument processing. This
      // ensures that missing required arguments do not trip us up.
      if (e.Argument.ArgumentName == "Help")
        e.Cancel = true;
    }
  }
#pragma warning restore 1591
}
