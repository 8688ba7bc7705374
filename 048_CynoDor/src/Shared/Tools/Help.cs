/*
 * Finds CynoDorHelp.exe and starts it on a topic, with CynoDor_Project as the default config.
 * HelpDirectory looks beside the entry assembly first and then in its Help subfolder. ShowHelp
 * throws if the executable cannot be found.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace CynoDor.Shared.Tools
{
  /// <summary>
  /// Locates CynoDorHelp.exe and starts it on a topic.
  /// </summary>
  public class Help
  {
    private string _helpDirectory;
    private string _HelpFileName;
    private const string HelpFilename = "CynoDorHelp.exe";

    public string HelpDirectory
    {
      get
      {
        // Resolves the folder again whenever the stored one is empty or no longer exists.
        if (string.IsNullOrEmpty(this._helpDirectory) || !Directory.Exists(this._helpDirectory))
        {
          this._helpDirectory = AssemblyInfo.GetEntryAssembly().GetDirectoryName();
          if (!File.Exists(Path.Combine(this._helpDirectory, "CynoDorHelp.exe")))
            this._helpDirectory = Path.Combine(this._helpDirectory, "Help");
        }
        return this._helpDirectory;
      }
      set
      {
        this._helpDirectory = value;
        // If the given folder lacks the executable, its Help subfolder is tried; if that also
        // lacks it, the given value is kept.
        if (!File.Exists(Path.Combine(this._helpDirectory, "CynoDorHelp.exe")))
          this._helpDirectory = Path.Combine(this._helpDirectory, "Help");
        if (!File.Exists(Path.Combine(this._helpDirectory, "CynoDorHelp.exe")))
          this._helpDirectory = value;
      }
    }

    private string HelpFileName
    {
      get
      {
        if (string.IsNullOrEmpty(this._HelpFileName))
          this._HelpFileName = Path.Combine(this.HelpDirectory, "CynoDorHelp.exe");
        return this._HelpFileName;
      }
    }

    public void ShowHelp(string config, int topicId)
    {
      this.ShowHelp(config, topicId, 0);
    }

    public void ShowHelp(string config, int topicId, int version)
    {
      if (File.Exists(this.HelpFileName))
      {
        if (string.IsNullOrEmpty(config))
          config = "CynoDor_Project";
        // Quotes are removed so the config stays one quoted argument; config A"B with topic 5
        // gives -Config "AB" -TopicId 5.
        string arguments = string.Format("-Config \"{0}\" -TopicId {1}", (object) config.Replace("\"", string.Empty), (object) topicId);
        // Zero, which the two-argument overload passes, leaves out the version switch.
        if (version > 0)
          arguments = arguments + " -version " + (object) version;
        Process.Start(new ProcessStartInfo(this.HelpFileName, arguments)
        {
          WorkingDirectory = this.HelpDirectory
        });
      }
      else
        throw new Exception("Die CynoDor Hilfe kann nicht gestartet werden. Bitte wenden Sie sich an Ihren Administrator.");
    }
  }
}
