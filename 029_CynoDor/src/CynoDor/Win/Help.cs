using System;
using System.IO;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Diagnostics;

namespace CynoDor.Win
{
    /// <summary>
    /// Helper-Klasse für die Hilfe
    /// </summary>
    [ComVisible(false)]
    public class Help
    {
        private string _HelpDirectory;
        private string _HelpFileName;
        /// <summary>
        /// Dateiname der EXE Datei der Hilfe
        /// </summary>
        private const String HELP_FILENAME = "CynoDorHelp.exe";

        /// <summary>
        /// Hilfe Verzeichnis
        /// </summary>
        public string HelpDirectory
        {
            get
            {
                // An unset or missing directory is resolved again: the application folder when it
                // holds CynoDorHelp.exe, otherwise its Help subfolder.
                if (string.IsNullOrEmpty(this._HelpDirectory) || !System.IO.Directory.Exists(this._HelpDirectory)==true)
                {
                    _HelpDirectory = CynoDor.Win.My.MyProject.Application.Info.DirectoryPath;
                    if (System.IO.File.Exists(Path.Combine(_HelpDirectory, HELP_FILENAME)) == false)
                    {
                        _HelpDirectory = System.IO.Path.Combine(_HelpDirectory, "Help");
                    }
                }
                return _HelpDirectory;
            }
            set
            {
                // The given folder is tried first, then its Help subfolder; if neither holds
                // CynoDorHelp.exe, the given value is kept as it is.
                _HelpDirectory = value;
                if (System.IO.File.Exists(Path.Combine(_HelpDirectory, HELP_FILENAME)) == false)
                {
                    _HelpDirectory = System.IO.Path.Combine(_HelpDirectory, "Help");
                }
                if (System.IO.File.Exists(Path.Combine(_HelpDirectory, HELP_FILENAME)) == false)
                {
                    _HelpDirectory = value;
                }
            }
        }
        
        /// <summary>
        /// Resolved once from HelpDirectory and then cached; a later change of HelpDirectory does
        /// not change it.
        /// </summary>
        private string HelpFileName
        {
            get
            {
                if (String.IsNullOrEmpty(_HelpFileName))
                {
                    _HelpFileName = System.IO.Path.Combine(HelpDirectory, HELP_FILENAME);
                }
                return _HelpFileName;
            }
        }
        
        /// <summary>
        /// Hilfe aufrufen
        /// </summary>
        /// <param name="config">Name der Helpconfig</param>
        /// <param name="topicId">Thema ID</param>
        public void ShowHelp(string config, int topicId)
        {
            ShowHelp(config, topicId, 0);
        }
        /// <summary>
        /// Hilfe aufrufen
        /// </summary>
        /// <param name="config">Name der Helpconfig</param>
        /// <param name="topicId">Thema ID</param>
        /// <param name="version">Versions ID der CynoDor Version</param>
        public void ShowHelp(string config, int topicId, int version)
        {
            // When the help program is missing, this throws instead of returning quietly.
            if (System.IO.File.Exists(HelpFileName))
            {
                if (string.IsNullOrEmpty(config))
                {
                    config = "CynoDor_Project";
                }
                // Double quotes in config are escaped so it stays one quoted argument. For
                // example, config a"b and topicId 12 give -Config "a\"b" -TopicId 12.
                string argument = string.Format("-Config \"{0}\" -TopicId {1}", config.Replace("\"", "\\\""), topicId);
                // A version of 0 or below adds no -version switch; the two-argument overload
                // passes 0.
                if (version > 0)
                {
                    argument += " -version " + Conversions.ToString(version);
                }
                ProcessStartInfo processInfo = new ProcessStartInfo(HelpFileName, argument);
                processInfo.WorkingDirectory = HelpDirectory;
                Process.Start(processInfo);
            }
            else
            {
                throw new Exception("Die CynoDor Hilfe kann nicht gestartet werden. Bitte wenden Sie sich an Ihren Administrator.");
            }
        }
    }

}
