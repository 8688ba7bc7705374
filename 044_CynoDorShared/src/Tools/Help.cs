/*
 * Starts an external help executable for a topic. HelpDirectory locates the folder holding the
 * executable, by default the entry assembly's directory or its Help subfolder, and HelpFileName
 * caches the full path built from it on first use. ShowHelp then launches the executable with
 * config, topic and optional version arguments, or throws when the executable is absent.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace CynoDor.Shared.Tools
{
    public class Help
    {
        private const string HelpFilename = "CynoDorHelp.exe";
        private string _helpDirectory;
        private string _HelpFileName;


        public string HelpDirectory
        {
            get
            {
                // The stored directory is worked out again whenever it is empty or no longer
                // exists.
                if (string.IsNullOrEmpty(_helpDirectory) || !Directory.Exists(_helpDirectory))
                {
                    _helpDirectory = AssemblyInfo.GetEntryAssembly().GetDirectoryName();
                    if (!File.Exists(Path.Combine(_helpDirectory, HelpFilename)))
                        _helpDirectory = Path.Combine(_helpDirectory, "Help");
                }
                return _helpDirectory;
            }
            set
            {
                _helpDirectory = value;
                // A given value is kept unless only its Help subfolder holds the executable; if
                // neither holds it, the value is kept as given.
                if (!File.Exists(Path.Combine(_helpDirectory, HelpFilename)))
                    _helpDirectory = Path.Combine(_helpDirectory, "Help");
                if (!File.Exists(Path.Combine(_helpDirectory, HelpFilename)))
                    _helpDirectory = value;
            }
        }

        private string HelpFileName
        {
            get
            {
                // The path is built once, so a later change of HelpDirectory does not affect the
                // path already cached.
                if (string.IsNullOrEmpty(_HelpFileName))
                    _HelpFileName = Path.Combine(HelpDirectory, HelpFilename);
                return _HelpFileName;
            }
        }

        public void ShowHelp(string config, int topicId)
        {
            ShowHelp(config, topicId, 0);
        }

        public void ShowHelp(string config, int topicId, int version)
        {
            if (File.Exists(HelpFileName))
            {
                if (string.IsNullOrEmpty(config))
                    config = "CynoDor_Project";
                // Embedded quotes are backslash-escaped so the config stays one quoted argument;
                // config a"b with topic 5 gives -Config "a\"b" -TopicId 5.
                var escapedConfig = config.Replace("\"", "\\\"");
                var arguments = $"-Config \"{escapedConfig}\" -TopicId {topicId}";
                if (version > 0)
                    arguments = $"{arguments} -version {version}";

                var psi = new ProcessStartInfo(HelpFileName, arguments)
                {
                    WorkingDirectory = HelpDirectory
                };
                Process.Start(psi);
            }
            else

                throw new Exception("Die CynoDor Hilfe kann nicht gestartet werden. Bitte wenden Sie sich an Ihren Administrator.");
        }
    }
}
