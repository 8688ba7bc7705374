using System;
using System.Diagnostics;
using System.IO;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Finds CynoDor.Help.exe and starts it on a given help topic.
    /// </summary>
    public class Help
    {
        private string _helpDirectory = null;
        private string _helpFileName = null;

        private const string HelpFilename = "CynoDor.Help.exe";

        public string HelpDirectory
        {
            get
            {
                // The directory is resolved again when it is unset or no longer exists. It first
                // tries the entry assembly's directory, otherwise its "Help" subfolder, and the
                // subfolder itself is not checked for the exe.
                if (string.IsNullOrEmpty(_helpDirectory) || !Directory.Exists(_helpDirectory))
                {
                    _helpDirectory = AssemblyInfo.GetEntryAssembly().GetDirectoryName();

                    if (!File.Exists(Path.Combine(_helpDirectory, HelpFilename)))
                    {
                        _helpDirectory = Path.Combine(_helpDirectory, "Help");
                    }
                }
                return _helpDirectory;
            }
            set
            {
                _helpDirectory = value;

                // Prefers value, then value\Help. If neither contains the exe, it falls back to
                // value unchanged.
                if (!File.Exists(Path.Combine(_helpDirectory, HelpFilename)))
                {
                    _helpDirectory = Path.Combine(_helpDirectory, "Help");
                }

                if (!File.Exists(Path.Combine(_helpDirectory, HelpFilename)))
                {
                    _helpDirectory = value;
                }
            }
        }

        private string HelpFileName
        {
            get
            {
                // The path is cached on first use, so a later change of HelpDirectory does not
                // affect which exe ShowHelp starts.
                if (string.IsNullOrEmpty(_helpFileName))
                {
                    _helpFileName = Path.Combine(this.HelpDirectory, HelpFilename);
                }
                return _helpFileName;
            }
        }

        #region Public methods

        /// <summary>
        /// Started die CynoDor.Help.exe und zeigt ein HilfeThema an. Falls die Datei nicht vorhanden ist/nicht gestartet werden konnte
        /// wird eine <see cref="Exception"/> geworfen.
        /// </summary>
        /// <exception cref="Exception">Open not possible</exception>
        /// <param name="config">Der Name des zu benutztenden CynoDor_Help Konfigurationsfiles.</param>
        /// <param name="topicId">Das Hilfethema welches angezeigt werden soll.</param>
        public void ShowHelp(string config, int topicId)
        {
            ShowHelp(config, topicId, 0);
        }


        public void ShowHelp(string config, int topicId, int version)
        {
            if (File.Exists(HelpFileName))
            {
                if (string.IsNullOrEmpty(config))
                {
                    // An empty config falls back to "CynoDor_Project".
                    config = "CynoDor_Project";
                }
                // Example: config "X", topic 12 and version 3 give -Config "X" -TopicId 12
                // -version 3. A version of 0 or less leaves out the -version switch.
                var argumentList = string.Format("-Config \"{0}\" -TopicId {1}", config, topicId);

                if (version > 0)
                {
                    argumentList = argumentList + " -version " + version;
                }

                var startInfo = new ProcessStartInfo(HelpFileName, argumentList) { WorkingDirectory = HelpDirectory };

                Process.Start(startInfo);
            }
            else
            {
                // Only a missing exe throws here; exceptions from Process.Start propagate
                // unchanged.
                throw new Exception("Die CynoDor Hilfe kann nicht gestartet werden. Bitte wenden Sie sich an Ihren Administrator.");
            }
        }


        #endregion
    }
}
