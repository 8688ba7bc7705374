/*
 * Startup checks that each read or write shared Globals state instead of passing values to one
 * another. CheckCommandLine waits for the process that MapInfoGis reports to exit. It then parses
 * the arguments into an edition and version label, stores it in the ini under
 * Allgemein/CommandArgsMapinfoVersion, and may set Globals.PreloadMi. CheckCynoDor and
 * CheckStarterIsNotRunning decide whether another session, or another copy of this executable, is
 * still active, and polling uses the same interval. The remaining checks validate the database
 * connection, opening a dialog when needed, check the application path, and seed a first user on
 * first login.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security;
using System.Threading;
using System.Windows;
using Caliburn.Micro;
using CynoDor.Extensions;
using CynoDor.Project.Management.Client.DatabaseManagement;
using CynoDor.Project.Management.Shared;
using CynoDor.Project.ManagementData;
using CynoDor.Shared.Error;
// ReSharper disable UseStringInterpolation

namespace CynoDor.Tools
{
    public class StartBL
    {
        /// <summary>
        /// Poll interval in milliseconds. Each wait loop sleeps this long per try and also passes
        /// it to MapInfoGis.GetNumberOfEfforts to get the try count n, so a loop sleeps at most n +
        /// 1 times.
        /// </summary>
        private const int Intervall = 500;
        
        public bool CheckArguments(StartupEventArgs e) => CheckCommandLine(e.Args);

        /// <summary>
        /// The command line alone (WPF's StartupEventArgs carries nothing else), so the check also runs without WPF.
        /// </summary>
        public bool CheckCommandLine(string[] args)
        {
            // An anonymous object with an Args property lets the body read e.Args exactly as it
            // would from StartupEventArgs.
            var e = new { Args = args };
            try
            {
                var commandArgsVersion = String.Empty;
                var miVersion = String.Empty;
                var isRuntime = false;
                var isPro = false;

                var mapInfoProcess = MapInfoGis.GetMapInfoProcess();

                // The wait happens only when there are arguments, and the loop stops early once
                // the process is gone.
                if (mapInfoProcess.IsNotNull() && e.Args.Any())
                {
                    var n = MapInfoGis.GetNumberOfEfforts(Intervall);
                    while (mapInfoProcess != null && (n >= 0))
                    {
                        Thread.Sleep(Intervall);
                        mapInfoProcess = MapInfoGis.GetMapInfoProcess();
                        --n;
                    }
                }

                // If the process is still running after the wait, no argument is parsed, so
                // commandArgsVersion stays empty and that empty value is still written below.
                if (mapInfoProcess.IsNull())
                {
                    // Arguments are handled in order, and later ones overwrite earlier results.
                    // For example, -runtime followed by a mapinfow.exe path ends with isRuntime
                    // false, and a later executable path replaces a -miversion value.
                    for (var i = 0; i <= (e.Args.Length - 1); i++)
                    {
                        switch (e.Args[i].ToLower())
                        {
                            // The value after -miversion is taken as is but not skipped. The next
                            // pass sees it again in the default branch, which ignores it unless it
                            // names one of the executables. A trailing -miversion with no value
                            // also falls to default.
                            case "-miversion" when e.Args.Length > i + 1:
                                
                                miVersion = e.Args[i + 1];
                                break;
                            
                            case "-runtime":
                                isRuntime = true;
                                break;
                            
                            case "-preload":
                                Globals.PreloadMi = true;
                                break;
                            
                            default:
                                if (e.Args[i].ContainsIC("mapinfow.exe") || e.Args[i].ContainsIC("mapinfor.exe"))
                                {
                                    var mapInfoPath = e.Args[i].ToLower();
                                    // A matched path without mapinfow in it, which here means
                                    // mapinfor.exe, counts as the runtime edition.
                                    isRuntime = !mapInfoPath.Contains("mapinfow");

                                    if (File.Exists(mapInfoPath))
                                    {
                                        var myFileVersionInfo = FileVersionInfo.GetVersionInfo(mapInfoPath);

                                        var miFileVersion = new Version(myFileVersionInfo.FileVersion);
                                        var version = String.Format("{0}.{1}", miFileVersion.Major, miFileVersion.Minor);

                                        // The length of the "Major.Minor" string decides how far
                                        // the value is scaled before it becomes the integer
                                        // version code. "Major.Minor" is parsed with the invariant culture.
                                        switch (version.Length)
                                        {
                                            // Example: file version 16.10 gives "16.10", which has
                                            // length 5, so the dot is dropped to give "1610".
                                            case 5:
                                                miVersion = version.Replace(".", "");
                                                break;
                                            // Example: 12.5 has length 4 and 12.5 * 100 gives
                                            // 1250; 9.5 has length 3 and gives 950. Lengths not
                                            // listed, such as "2019.0", leave miVersion as it was.
                                            case 4:
                                            case 3:
                                                miVersion = (Double.Parse(version, CultureInfo.InvariantCulture) * 100).ToString();
                                                break;
                                            case 2:
                                                miVersion = (Double.Parse(version, CultureInfo.InvariantCulture) * 1000).ToString();
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        // A path that does not exist clears any version found so
                                        // far, including one from -miversion, so no label is
                                        // written.
                                        miVersion = null;
                                    }
                                }
                                else if (e.Args[i].ContainsIC("mapinfopro.exe"))
                                {
                                    // isPro is set even when the file is missing; unlike the
                                    // branch above, a missing file leaves miVersion unchanged.
                                    isPro = true;
                                    var mapInfoProPath = e.Args[i].ToLower();
                                
                                    if (File.Exists(mapInfoProPath))
                                    {
                                        var myFileVersionInfo = FileVersionInfo.GetVersionInfo(mapInfoProPath);
                                        
                                        var miFileVersion = new Version(myFileVersionInfo.FileVersion);
                                        var version = String.Format("{0}.{1}", miFileVersion.Major, miFileVersion.Minor);
                                        
                                        switch (version.Length)
                                        {
                                            case 5:
                                                miVersion = version.Replace(".", "");
                                                break;
                                            case 4:
                                            case 3:
                                                miVersion = (Double.Parse(version, CultureInfo.InvariantCulture) * 100).ToString();
                                                break;
                                            case 2:
                                                miVersion = (Double.Parse(version, CultureInfo.InvariantCulture) * 1000).ToString();
                                                break;
                                        }
                                    }
                                }
                                            
                                break;
                        }
                    }
                }
                
                if (!String.IsNullOrEmpty(miVersion))
                {
                    // Example: "1250" becomes 12.5 and is formatted with en-US, so the separator
                    // is a dot and the label is "Professional 12.5"; "1610" gives "16.1". A
                    // non-numeric -miversion value makes Convert.ToInt32 throw, which lands in the
                    // catch and returns false without writing the ini.
                    var versionCode = Convert.ToInt32(miVersion);
                    var versionText = (versionCode / 100.0).ToString(new CultureInfo("en-US"));

                    // Pro takes precedence over runtime; with neither flag the label is
                    // Professional.
                    if (isPro)
                        commandArgsVersion = "Pro " + versionText;
                    else if (isRuntime)
                        commandArgsVersion = "Runtime " + versionText;
                    else
                        commandArgsVersion = "Professional " + versionText;
                }

                // Written on every successful pass, so an empty string replaces a label stored by
                // an earlier start.
                Globals.AppInfo.Ini.WriteString("Allgemein", "CommandArgsMapinfoVersion", commandArgsVersion);
                
                return true;
            }
            catch (Exception exp)
            {
                // Any failure, such as a FileVersion that Version cannot parse, is shown to the
                // user and reported as false instead of propagating.
                Globals.AppInfo.Message.Show(exp);
            }

            return false;
        }

        /// <summary>
        /// Decides whether startup may go on from the process check and the MapInfoGis session
        /// state, with one branch for each combination.
        /// </summary>
        public bool CheckCynoDor()
        {
            var mapInfoGis = new MapInfoGis();
            
            var isRunning = MapInfoGis.GetMapInfoProcess().IsNotNull();
            
            Unclassified.FieldLog.FL.Trace($"MapinfoRunning {isRunning}");
            Unclassified.FieldLog.FL.Trace($"GisVisible {mapInfoGis.Visible}");
            Unclassified.FieldLog.FL.Trace($"CynoDorIsRunning {mapInfoGis.CynoDorIsRunning()}");

            // Returns false only when a visible session running CynoDor could be brought to the
            // front, so the caller should not start a second one.
            if (isRunning && mapInfoGis.Visible && mapInfoGis.CynoDorIsRunning())
            {
                // If SetFocus fails, control falls through to return true, so a new start is
                // allowed.
                if (MapInfoGis.SetFocus())
                    return false;          
            }
            else if (isRunning && !mapInfoGis.Visible && mapInfoGis.CynoDorIsRunning())
            {
                // A hidden session that still runs CynoDor is ended and reset so a fresh one can
                // start, and true is returned.
                mapInfoGis.MIdo("End MapInfo");
                mapInfoGis.ResetMapInfoApplication();
            }
            else
            {
                // In every other case, meaning no process or no CynoDor in it, the stored
                // application and login types are cleared and the starting flag is reset.
                Globals.AppInfo.UserSettings.ApplicationTyp = -1;
                Globals.AppInfo.UserSettings.LoginType = CynoDorIni.LoginTypeEnum._unknown_;
                Globals.IsStarting = false;
            }

            return true;
        }

        public bool CheckStarterIsNotRunning()
        {
            // Waits at most n + 1 intervals for other copies to exit, then checks once more, so
            // the result reflects the state after the last sleep.
            var n = MapInfoGis.GetNumberOfEfforts(Intervall);
            while (StarterIsRunning() && (n >= 0))
            {
                Thread.Sleep(Intervall);
                --n;
            }

            return !StarterIsRunning();
        }

        private bool StarterIsRunning()
        {
            var currentProcess = Process.GetCurrentProcess();
            var processes = Process.GetProcessesByName(currentProcess.ProcessName);

            // Candidates share the process name. The current process is excluded by Id, and a
            // match also needs the same executable file name from MainModule.
            return processes.Where(p => p.Id != currentProcess.Id).Any(p => Path.GetFileName(p.MainModule?.FileName) == Path.GetFileName(currentProcess.MainModule?.FileName));
        }

        /// <summary>
        /// Returns true at once when the stored settings pass the test. Otherwise the database
        /// dialog must be confirmed or a WarningException is thrown, so this method never returns
        /// false.
        /// </summary>
        public bool CheckConnectionSettings()
        {
            var result = ProjektManagementDataStoreBL.TestConnectionSettings();
            
            if (result.Value)
                return true;

            // Database creation is offered only when the test reports the message NewConfig.
            var window = new DatabaseManagementWindow
            {
                AllowDbCreation = result.Message == "NewConfig"
            };
            var dialogResult = window.ShowDialog();
            if (dialogResult != null && dialogResult.Value)
            {
                // The config is reloaded so the settings confirmed in the dialog take effect.
                Globals.AppInfo.RefreshConfig();
                return true;
            }

            // Reached when the dialog is cancelled or closed without a true result.
            throw new WarningException("Die aktuelle Datenbankverbindung ist nicht valide!");
        }

        public void CheckAppPath()
        {
            try
            {
                // PathBL is disposed after the check; any exception is shown and swallowed, so
                // callers carry on.
                using (var pathBl = new PathBL(Globals.AppInfo.ProjektManagementDataStore))
                {
                    pathBl.CheckAppPath();
                }
            }
            catch (Exception exp)
            {
                Globals.AppInfo.Message.Show(exp);
            }
        }

        public void CheckFirstLogin()
        {
            // The data store BL taken from Globals is disposed when this method ends.
            using (var projectManagementDataStoreBL = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                // The IsFirstLogin value is read as a bool, with true passed as the fallback;
                // false means setup already ran.
                if (!projectManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.IsFirstLogin).ConvertTo<bool>(true))
                    return;

                // Seeding happens only when no users exist. Two groups are created, and the new
                // Administrator user joins only the second one, Jeder.
                if (!projectManagementDataStoreBL.GetUser().Any())
                {
                    projectManagementDataStoreBL.CreateUserGroup("Administratoren", true);
                    var userGroup = projectManagementDataStoreBL.CreateUserGroup("Jeder", true);

                    var user = projectManagementDataStoreBL.CreateUser("Administrator", "Administrator", true, true, true);
                    projectManagementDataStoreBL.AddUserToUserGroup(user, userGroup, true);
                    Globals.AppInfo.UserSettings.LastUser = user.Name;
                }

                // The flag is cleared whether or not users were created, so later calls return
                // early at the check above.
                projectManagementDataStoreBL.SetCynoDorMetaData(CynoDorMetaDataKey.IsFirstLogin, false.ToString(), false);
            }
        }
    }
}
