using System;

using System.Diagnostics;


using System.IO;
namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Locates CynoDor.Help.exe and starts it at a topic. A missing executable raises an
    /// exception.
    /// </summary>
    public class Help
    {
        #region Fields
        private string _helpDirectory;
        private string _helpFileName;
        private const string HelpFilename = "CynoDor.Help.exe";
        #endregion

        #region Properties
        /// <summary>
        /// Gets and sets the help directory
        /// </summary>
        public string HelpDirectory
        {
            get
            {
                // Recomputed whenever the value is unset or the directory no longer exists. It
                // uses the entry assembly folder if the executable is there, otherwise that
                // folder's Help subfolder, without checking that the subfolder exists.
                if (string.IsNullOrEmpty(_helpDirectory) || Directory.Exists(_helpDirectory) == false)
                {
                    // Without a managed entry assembly, this falls back to the assembly calling
                    // AssemblyInfo.GetEntryAssembly, which is this library.
                    _helpDirectory = AssemblyExtensions.GetDirectoryName(AssemblyInfo.GetEntryAssembly());

                    if (File.Exists(Path.Combine(_helpDirectory,HelpFilename)) == false)
                    {
                        _helpDirectory = Path.Combine(_helpDirectory , "Help");
                    }

                }

                return _helpDirectory;
            }
            // Keeps value if the executable is directly inside it, else uses value\Help if it is
            // there, else keeps value unchanged. E.g. C:\App with the executable in C:\App\Help
            // becomes C:\App\Help.
            set
            {
                _helpDirectory = value;
                if (File.Exists(Path.Combine(_helpDirectory, HelpFilename)) == false)
                {
                    _helpDirectory = Path.Combine(_helpDirectory, "Help");
                }
                if (File.Exists(Path.Combine(_helpDirectory, HelpFilename)) == false)
                {
                    _helpDirectory = value;
                }

            }
        }

        private string HelpFileName
        {
            get
            {
                // Cached on first use. Setting HelpDirectory afterwards does not change the path
                // that is started.
                if (string.IsNullOrEmpty(_helpFileName))
                {

                    _helpFileName = Path.Combine(HelpDirectory, HelpFilename); ;

                }

                return _helpFileName;
            }
        }
        #endregion

        #region ShowHelp

        /// <summary>
        /// Shows the CynoDor help. To define the help topic the config and topic-id are  required. The topic-id must be provided from the client administrator. The deault config is CynoDor_Project.
        /// </summary>
        public void ShowHelp(string config, int topicId)
        {
            ShowHelp(config, topicId, 0);
        }
        /// <summary>
        /// Shows the CynoDor help. To define the help topic the config and topic-id are  required. The topic-id must be provided from the client administrator. 
        /// </summary>
        /// <param name="config">Nahmen der Konfiguration bzw. des Projektes. You can get the config from your client administrator. Default CynoDor_Project</param>
        /// <param name="topicId">Themenindex dieses kann mit dem Administrator abgestimmt werden</param>
        /// <param name="version">If version > als 0 it will automaticly set as required parameter by the CynoDor.Help. If version is not provided or 0 the CynoDor.Help will try to determine the current CynoDor version</param>
        public void ShowHelp(string config, int topicId, int version)
        {

            if (File.Exists(HelpFileName))
            {
                if (string.IsNullOrEmpty(config))
                {
                    config = "CynoDor_Project";
                }

                // E.g. config CynoDor_Project, topic 12, version 3 gives: -Config
                // "CynoDor_Project" -TopicId 12 -version 3.
                string args = string.Format("-Config \"{0}\" -TopicId {1}", config, topicId);

                // A version of 0 or below is left out.
                if (version > 0)
                {
                    args = args + " -version " + version;
                }


                var prc = new ProcessStartInfo(HelpFileName, args);
                // The viewer runs with the help directory as its working directory, not the
                // caller's.
                prc.WorkingDirectory = HelpDirectory;
                

                Process.Start(prc);


            }
            else
            {

                throw new Exception("Die CynoDor Hilfe kann nicht gestartet werden. Bitte wenden Sie sich an Ihren Administrator.");
            }

        }
        #endregion
    }
}
