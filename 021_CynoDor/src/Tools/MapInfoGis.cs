/*
 * Finds, starts, controls and ends a MapInfo desktop process through COM automation, the Windows
 * process list and the LocalMachine registry. A single static COM reference is created lazily by
 * the MapInfoApp getter and shared by every instance. Each new instance sets it back to null, and
 * so do several failure paths, so the next access reconnects. Several calls retry in 500 ms steps
 * up to a count derived from Timeout. StartMapInfo and StartCynoDor launch MapInfo or open the
 * MapBasic add-on, and TerminateMapInfo kills the process once it is idle and hidden.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Automation;
using CynoDor.Project.Management.Shared;
using Microsoft.Win32;

namespace CynoDor.Tools
{
   // MapInfo's COM interop: the automation interfaces of CynoDor.Interop.MI17, which the MapInfo object implements.
   using MapInfo = CynoDor.Interop.MI17;

   public class MapInfoGis
   {
      /// <summary>
      /// Win32 calls used only by SetFocus to check whether the main window is minimized and to
      /// restore it.
      /// </summary>
      [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
      private static extern bool ShowWindow(IntPtr hwnd, int nCmdShow);
      [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
      private static extern int GetWindowLong(IntPtr hwnd, int nIndex);
      private const int SW_RESTORE = 9;
      private const int GWL_STYLE = -16;
      private const int WS_MINIMIZE = 0x20000000;

      /// <summary>
      /// Total wait budget in seconds; GetNumberOfEfforts turns it into a retry count for a given
      /// interval in milliseconds.
      /// </summary>
      private const int Timeout = 120;
      /// <summary>
      /// Static, so the performance counter error in MapInfoIdle is shown to the user only once per
      /// process; later failures are only thrown.
      /// </summary>
      private static bool FirstError = true;
      /// <summary>
      /// Cached COM object for all instances; null means "not connected" and makes the MapInfoApp
      /// getter try to connect again.
      /// </summary>
      private static      MapInfo.MapInfoApplication _mapInfoApp;
      /*-------------------------------------------------------------------------------------*\
      |*							Konstruktor
      \*_____________________________________________________________________________________*/
      #region //--- Konstruktor
      public MapInfoGis()
      {
         // Every construction drops the shared connection, so code that creates a new MapInfoGis
         // in a loop reconnects on each pass.
         ResetMapInfoApplication();
      }

      public static int GetNumberOfEfforts(int intervallTime)
      {
         // Example: an interval of 500 gives round(120 * 1000 / 500) = 240 attempts, roughly two
         // minutes of sleeping.
         return Convert.ToInt32(Math.Round(Timeout * 1000 / (double) intervallTime));
      }
      #endregion
      /*-------------------------------------------------------------------------------------*\
      |*							Eigenschaften
      \*_____________________________________________________________________________________*/

      #region //--- Eigenschaften ---
      private static MapInfo.MapInfoApplication MapInfoApp
      {
         get
         {
            // The connection is attempted only while the cache is empty. A failed attempt leaves
            // it null and returns null to the caller; no exception escapes.
            if (_mapInfoApp == null)
            {
               if (_mapInfoApp == null)
               {
                  try
                  {
                     // Mono's VB runtime has no running object table (GetObject fails there); its CreateObject finds the class by ProgId.
                     _mapInfoApp = (MapInfo.MapInfoApplication)(Type.GetType("Mono.Runtime") == null ? Microsoft.VisualBasic.Interaction.GetObject(null, "MapInfo.Application.x64") : Microsoft.VisualBasic.Interaction.CreateObject("MapInfo.Application.x64"));
                  }
                  catch
                  {
                     
                  }
               }
               // Fallback through the version-specific 64-bit ProgIds for i = 1700, 1750 and 1800,
               // stopping at the first that yields an object.
               if (_mapInfoApp == null)
               {
                  for (var i = 1700; i <= 1800; i += 50)
                  {
                     try
                     {
                        _mapInfoApp = GetMapInfoProfessional64Object(i);
                        if (_mapInfoApp != null) break;
                     }
                     catch
                     {
                     }
                  }
               }
            }
            return _mapInfoApp;
         }
      }

      /// <summary>
      /// Reading MapInfoApp may itself attempt a connection, so this property can be slow when
      /// MapInfo is not running.
      /// </summary>
      public static string CurrentMapInfoName { get { return MapInfoApp != null ? MapInfoApp.FullName : string.Empty; } }

      public static string CurrentMapInfoShortName
      {
         get
         {
            if (MapInfoApp != null)
            {
               // Version is converted to an integer and divided by 100. Example: "1750" becomes
               // 17.5, which is formatted with en-US so the separator is always a dot.
               var ver = (Convert.ToInt32(MapInfoApp.Version) / 100.0).ToString(new CultureInfo("en-US"));
               // The edition is judged only by whether the executable path contains "runtime"
               // (checked with ContainsIC); anything else is reported as Professional.
               return MapInfoApp.FullName.ContainsIC("runtime") ? "Runtime " + ver : "Professional " + ver;
            }
            else return string.Empty;
         }
      }


      public void ResetMapInfoApplication()
      {
         _mapInfoApp = null;
      }

      private static MapInfo.MapInfoApplication GetMapInfoProfessionalObject(int miVersion)
      {
         return (MapInfo.MapInfoApplication)Microsoft.VisualBasic.Interaction.GetObject(null, $"MapInfo.Application.{miVersion}");
      }

      private static MapInfo.MapInfoApplication GetMapInfoRuntimeObject(int miVersion)
      {
         return (MapInfo.MapInfoApplication)Microsoft.VisualBasic.Interaction.GetObject(null, $"MapInfo.Runtime.{miVersion}");
      }

      private static MapInfo.MapInfoApplication GetMapInfoProfessional64Object(int miVersion)
      {
         return (MapInfo.MapInfoApplication)Microsoft.VisualBasic.Interaction.GetObject(null, $"MapInfo.Applicationx64.{miVersion}");
      }


      /// <summary>
      /// Rebuilt on every read from the MapBasic applications loaded in MapInfo, each reduced to a
      /// lower-case file name without extension. The list is empty when there is no connection.
      /// </summary>
      private List<string> RunningApplications
      {
         get
         {
            _runningApplications = new List<string>();

            if (MapInfoApp != null)
            {
               var result = (MapInfo.DMBApplications)MapInfoApp.MBApplications;
               foreach (MapInfo.DMapBasicApplication item in result) _runningApplications.Add(Path.GetFileNameWithoutExtension(item.FullName)?.ToLower());
            }

            return _runningApplications;
         }
      }

      public bool Visible
      {
         get
         {
            if (MapInfoApp != null)
            {
               try
               {
                  // A COM failure here is taken to mean the connection is lost: the cache is
                  // cleared and false is returned.
                  return MapInfoApp.Visible;
               }
               catch (Exception)
               {
                  _mapInfoApp = null;
               }
            }

            return false;
         }
         set
         {
            // Without a connection the assignment is silently dropped.
            if (MapInfoApp != null) MapInfoApp.Visible = value;
         }
      }

      public string FullName
      {
         get
         {
            var intervallTime = 500;
            var numberOfEfforts = GetNumberOfEfforts(intervallTime);

            // Retries the COM read every 500 ms. When the counter reaches zero, after 240 failed
            // attempts, the next pass returns an empty string instead of reading again.
            while (numberOfEfforts >= 0)
            {
               try
               {
                  return numberOfEfforts == 0 ? string.Empty : MapInfoApp.FullName;
               }
               catch (Exception)
               {
                  Thread.Sleep(intervallTime);
                  --numberOfEfforts;
               }
            }

            return string.Empty;
         }
      }
      #endregion

      /*-------------------------------------------------------------------------------------*\
      |*							Methoden
      \*_____________________________________________________________________________________*/
      #region //--- MapInfo Methoden
      public bool MIdo(string kom)
      {
         // The public overload always asks for error translation, so failed commands surface as
         // exceptions rather than false.
         return MIdo(kom, true);
      }

      private bool MIdo(string kom, bool showErrMsg)
      {
         int intervallTime = 500;
         int numberOfEfforts = GetNumberOfEfforts(intervallTime);

         // Waits in 500 ms steps for a COM connection and gives up with false after 240 attempts.
         while (numberOfEfforts >= 0)
         {
            try
            {
               if (numberOfEfforts == 0) return false;
               if (MapInfoApp == null)
               {
                  Thread.Sleep(intervallTime);
                  --numberOfEfforts;
               }
               else break;
            }
            catch (Exception)
            {
               Thread.Sleep(intervallTime);
               --numberOfEfforts;
            }
         }

         try
         {
            // Sent before every command; a failure of this statement is ignored so that the real
            // command still runs.
            MapInfoApp?.Do("SET PROGRESSBARS OFF");
         }
         catch
         {
         }

         if (!showErrMsg)
         {
            try
            {
               MapInfoApp?.Do(kom);
               return true;
            }
            catch
            {

            }
         }
         else
         {
            try
            {
               MapInfoApp?.Do(kom);
               return true;
            }
            catch (Exception ex)
            {
               // With no connection left, no error code can be read, so the original COM exception
               // is rethrown unchanged.
               if (MapInfoApp == null) throw;
               var errorCode = MapInfoApp.LastErrorCode;
               var errorMessage = MapInfoApp.LastErrorMessage;

               // Selected MapInfo error codes are turned into German user messages. Code 1311
               // passes MapInfo's own message through.
               switch (errorCode)
               {
                  case 1311:
                     throw new Exception(errorMessage);
                  case 1571:
                     throw new Exception("Ungültige Sortierspalte. Bitte überprüfen Sie die Konfigurationsdatei der Fachschale." + Environment.NewLine + $"({errorMessage})");
                  case 1966:
                     throw new Exception("Die Relationsstruktur wurde von einem anderen Anwender verändert. Bitte laden Sie die Gruppe neu.");
                  default:
                     // Other errors are rethrown as they are, unless the message contains the
                     // German "uninitialized object variable" text. In that case the error is
                     // shown to the user and then replaced by an exception naming the failed
                     // command.
                     if (!ex.Message.Contains("nicht initialisierte object-Variable")) throw;
                     Globals.AppInfo.Message.Show(ex);
                     throw new Exception(kom + " Für diese Funktion fehlt das benötigte graphische Objekt!");
               }
            }
         }

         return false;
      }

      public bool CynoDorIsRunning()
      {
         // True when a loaded MapBasic application is named "cynodor", compared through IsEqual
         // with true as its flag.
         return RunningApplications.Any(a => a.IsEqual("cynodor", true));
      }

      public bool MapInfoIdle(bool starting)
      {
         // Without a MapInfo process in this session, the method reports idle at once.
         Process mapInfo = GetMapInfoProcess();

         if (mapInfo != null)
         {
            try
            {
               using (PerformanceCounter performanceCounter = new PerformanceCounter("Process", "% Processor Time", mapInfo.ProcessName))
               {
                  /* Wichtig! Beim ersten Abruf gibt der PerformanceCounter stets 0 zurück!	*/
                  performanceCounter.NextValue();
                  // Takes two samples one second apart; only the second reflects CPU use, and
                  // MapInfo counts as idle at 1 % or less.
                  Thread.Sleep(1000);
                  return performanceCounter.NextValue() <= 1;
               }
            }
            catch (Exception ex)
            {
               // The starting flag only chooses the wording of the message (started or ended, plus
               // the performance counter hint when starting).
               var cynodorEx = new Exception("MapInfo konnte nicht " + (starting ? "gestartet" : "beendetet") + " werden" + (starting ? ", da der PerformanceCounter beschädigt ist" : "") + "!", ex);
               if (FirstError)
               {
                  Globals.AppInfo.Message.Show(cynodorEx);
                  FirstError = false;
               }
               throw cynodorEx;
            }
         }

         return true;
      }

      public void RunMenuCommandId(int id)
      {
         // Blocks with no limit until a COM connection exists, then runs the menu command through
         // MIdo.
         while (MapInfoApp == null)
         {
            Thread.Sleep(500);
         }
         MIdo($"Run Menu Command ID {id}");
      }

      public static bool SetFocus()
      {
         Process mapInfo = GetMapInfoProcess();
         if (mapInfo == null) return false;
         IntPtr hwnd = mapInfo.MainWindowHandle;
         int windowStyle = GetWindowLong(hwnd, GWL_STYLE);
         // A minimized window is only restored, and true is returned without a focus call.
         if ((windowStyle & WS_MINIMIZE) == WS_MINIMIZE)
         {
            ShowWindow(hwnd, SW_RESTORE);
            return true;
         }
         
         // Otherwise focus is set through UI Automation. Failures are ignored and still count as
         // success, as long as an element was found for the handle.
         var automationElement = AutomationElement.FromHandle(hwnd);
         if (automationElement != null)
         {
            try
            {
               automationElement.SetFocus();
            }
            catch
            {
               // ignored
            }
            return true;
         }

         return false;
      }
      #endregion

      /*-------------------------------------------------------------------------------------*\
      |*							Private Methoden
      \*_____________________________________________________________________________________*/
      #region //--- Statische Methoden ---

      public class MapInfoExecutable
      {
         public enum TypeEnum { Professional, Runtime, Pro }
         public TypeEnum Type { get; set; }
         /// <summary>
         /// Version is in hundredths. Example: Pro with 1750 gives "Pro 17.5", and 1700 gives "Pro
         /// 17".
         /// </summary>
         public string Name
         {
            get
            {
               var ver = (Version / 100.0).ToString(new CultureInfo("en-US"));
               return Type == TypeEnum.Runtime ? "Runtime " + ver : Type == TypeEnum.Professional ? "Professional " + ver : "Pro " + ver;
            }
         }
         public int Version { get; set; }
         public string ProgramDirectory { get; set; }
         private string FileName { get { return Type == TypeEnum.Runtime ? "MapInfor.exe" : Type == TypeEnum.Professional ? "MapInfow.exe" : "MapInfoPro.exe"; } }
         /// <summary>
         /// Empty when ProgramDirectory is empty; the type picks one of three executable names.
         /// </summary>
         public string FullName { get { return ProgramDirectory.IsNotEmpty() && FileName.IsNotEmpty() ? Path.Combine(ProgramDirectory, FileName) : ""; } }

         public static bool IsEqual(MapInfoExecutable item1, MapInfoExecutable item2)
         {
            // Two nulls are equal; otherwise the full paths are compared through IsEqual with true
            // as its flag.
            if (item1 == null && item2 == null) return true;
            else if (item1 != null && item2 != null) return item1.FullName.IsEqual(item2.FullName, true);
            return false;
         }
      }


      public static MapInfoExecutable GetMapInfoExecutable()
      {

        // Reads the registered program directory and accepts it only if MapInfoPro.exe is present
        // there. Any other outcome ends in the exception below.
        string directory = GetMapInfoDirectory("SOFTWARE\\MapInfo\\MapInfo\\Professional");
        if (directory.IsNotEmpty())
        {
          var file = Path.Combine(directory, "MapInfoPro.exe");
          if (File.Exists(file))
          {
              var version = GetMapInfoVersion("SOFTWARE\\MapInfo\\MapInfo\\Professional");
              return new MapInfoExecutable()
              {
                  Version = version,
                  ProgramDirectory = directory,
                  Type = MapInfoExecutable.TypeEnum.Pro
              };

          }
        }
        throw new Exception("Es wurde keine MapInfo Installation gefunden!");

      }

      public static MapInfoExecutable GetMapInfoExecutable(string cmdargsversion)
      {
         var miExecutables = GetMapInfoExecutables();
         // Matches the given text against Name, for example "Pro 17.5", and returns null if
         // nothing matches. Since GetMapInfoExecutables lists only Pro entries, only "Pro …" names
         // can match.
         return miExecutables.Where(m => m.Name.IsEqual(cmdargsversion, true)).FirstOrDefault();
      }

      private static string GetMapInfoDirectory(string mainKey)
      {
         try
         {
            using (RegistryKey registryKeyMi = GetRegistryKey(mainKey))
            {
               if (registryKeyMi != null)
               {
                  // A missing key yields null. A missing value, or any other error, is logged and
                  // also yields null.
                  return registryKeyMi.GetValue("ProgramDirectory").ToString();
               }
            }
         }
         catch (Exception ex)
         {
            Globals.AppInfo.Protocol.Write(ex);
         }
         return null;
      }

      private static int GetMapInfoVersion(string mainKey)
      {
         try
         {
            using (RegistryKey registryKeyMi = GetRegistryKey(mainKey))
            {
               if (registryKeyMi != null)
               {
                  // Returns 0 if the key is missing, or if the value is absent or not an integer;
                  // errors are logged.
                  return int.Parse(registryKeyMi.GetValue("Version").ToString());
               }
            }
         }
         catch (Exception ex)
         {
            Globals.AppInfo.Protocol.Write(ex);
         }
        return 0;
      }

      private static RegistryKey GetRegistryKey(string mainKey)
      {

        // Opens the key read-only under HKEY_LOCAL_MACHINE and returns null if it does not exist.
        return  Registry.LocalMachine.OpenSubKey(mainKey, RegistryKeyPermissionCheck.Default);

      }

      public static string GetCynoDorPath()
      {
         // Wrapped in double quotes so that an application path with spaces stays a single
         // command-line argument.
         return "\"" + Path.Combine(Globals.AppInfo.AppPath, "Project.mbx") + "\"";
      }

      private static void StartNewMapInfo(MapInfoExecutable miExecutable)
      {
         if (miExecutable.Type == MapInfoExecutable.TypeEnum.Runtime)
         {
         }
         else if (File.Exists(miExecutable.FullName))
         {
            // The login type is stored before launch, and MapInfo is started with "-server" and
            // the quoted add-on path. Nothing is started unless the executable file exists.
            Globals.AppInfo.UserSettings.LoginType = CynoDorIni.LoginTypeEnum.CynoDorLogin;
            Process.Start(miExecutable.FullName, "-server " + GetCynoDorPath());
         }
      }

      public static void StartMapInfo(MapInfoExecutable mapInfoExecutable, bool terminateRunningMI)
      {
        try
        {
         int intervallTime = 500;
         int numberOfEfforts = GetNumberOfEfforts(intervallTime);

         // First pass: if the cached connection already belongs to the requested executable,
         // nothing more is done. A COM failure drops the cache and retries up to 240 times.
         while (numberOfEfforts > 0)
         {
            try
            {
               if (MapInfoApp != null && mapInfoExecutable != null && MapInfoApp.FullName.IsEqual(mapInfoExecutable.FullName, true))
               {
                  return;
               }
               break;
            }
            catch (Exception)
            {
               Thread.Sleep(intervallTime);
               --numberOfEfforts;
               _mapInfoApp = null;
            }
         }

         // A MapInfo of a different executable is ended first when the caller asks for it;
         // TerminateMapInfo may refuse if that instance is visible or has the add-on loaded.
         if (terminateRunningMI && mapInfoExecutable != null && MapInfoApp != null && !MapInfoApp.FullName.IsEqual(mapInfoExecutable.FullName, true))
         {
            Thread.Sleep(1000);
            TerminateMapInfo();
            _mapInfoApp = null;
         }

         Process miPro = GetMapInfoProcess();
         // When no executable is given, the registered Pro installation is used; this throws if
         // none is found, and the catch below logs it.
         MapInfoExecutable miExe = mapInfoExecutable ?? GetMapInfoExecutable();
         if (miPro == null)
         {
            _mapInfoApp = null;
            StartNewMapInfo(miExe);
         }
         else
         {
            // Each pass creates a new MapInfoGis, which forces a fresh COM connection. A hidden
            // MapInfo without the add-on is polled every 500 ms. If its process disappears, a new
            // one is started and the loop ends because miPro is null.
            int effortsMIObject = GetNumberOfEfforts(intervallTime);
            while (miPro != null && effortsMIObject >= 0)
            {
               MapInfoGis miGis = new MapInfoGis();
               if (!miGis.Visible && !miGis.CynoDorIsRunning())
               {
                  Thread.Sleep(intervallTime);
                  --effortsMIObject;
                  miPro = GetMapInfoProcess();
                  if (miPro == null)
                  {
                     StartNewMapInfo(miExe);
                  }
                  if (effortsMIObject < 0)
                  {
                     _mapInfoApp = null;
                     // After the retry budget is used up, the add-on path is handed to
                     // Process.Start anyway.
                     Process.Start(GetCynoDorPath());
                     break;
                  }
               } 
               else
               {
                  // A visible MapInfo, or one with the add-on already loaded, gets the add-on path
                  // opened at once.
                  Process.Start(GetCynoDorPath());
                  break;
               }
            }
         }
        }
        catch (Exception ex)
        {
          // Every failure, including a missing installation, is only logged; callers get no error.
          Globals.AppInfo.Protocol.Write(ex);
        }

      }

      public static Process GetMapInfoProcess()
      {
         Process[] processList = Process.GetProcesses();
         // Only processes in the caller's session count, so a MapInfo in another session is never
         // found or killed; the name check uses StartsWithIC with "mapinfo".
         return processList.Where(p => p.ProcessName.StartsWithIC("mapinfo") && p.SessionId == Process.GetCurrentProcess().SessionId).FirstOrDefault();
      }

      /// <summary>
      /// Hier wird MapInfo beendet, aber nur wenn CynoDor nicht mehr läuft!
      /// </summary>
      public static bool TerminateMapInfo(bool checkCynoDor = true)
      {
         try
         {
            Process miPro = GetMapInfoProcess();
            if (miPro != null)
            {
               MapInfoGis miGis = new MapInfoGis();
               // Waits with no limit until the process is idle; if MapInfoIdle throws, the catch
               // below logs it and returns false.
               while (!miGis.MapInfoIdle(false))
               {
                  Thread.Sleep(500);
               }

               // A visible MapInfo is never ended; the running add-on blocks termination only
               // while checkCynoDor is set.
               if (!miGis.Visible && (!checkCynoDor || !miGis.CynoDorIsRunning()))
               {

                  miPro.Kill();
                  return true;
               }
               else return false;
            }
            else return true;
         }
         catch (Exception ex)
         {
            Globals.AppInfo.Protocol.Write(ex);
            return false;
         }

      }

      public static List<MapInfoExecutable> GetMapInfoExecutables()
      {
        Globals.AppInfo.Debug.Write("BEGIN", "GetMapInfoExecutables");
        // Only the Professional registry branch is scanned, and each entry gets the Pro type.
        List<MapInfoExecutable> miExecutables = GetMapInfoExecutables(MapInfoExecutable.TypeEnum.Pro);
        Globals.AppInfo.Debug.Write("END", "GetMapInfoExecutables");
        return miExecutables;
      }

      private static List<MapInfoExecutable> GetMapInfoExecutables(MapInfoExecutable.TypeEnum type)
      {
         var key = "SOFTWARE\\MapInfo\\MapInfo\\Professional";
         if (type == MapInfoExecutable.TypeEnum.Runtime) key = "SOFTWARE\\MapInfo\\MapInfo\\Runtime";
         List<MapInfoExecutable> miList = new List<MapInfoExecutable>();
       
         using (RegistryKey rkMiFile = GetRegistryKey(key))
         {
            if (rkMiFile == null) return miList;
            {
               // Each subkey name is parsed as the integer version, for example "1750". Entries
               // whose ProgramDirectory does not exist on disk are skipped.
               foreach (string ver in rkMiFile.GetSubKeyNames())
               {
                 RegistryKey miInst = rkMiFile.OpenSubKey(ver);
                  if (miInst != null)
                  {
                     string dir = miInst.GetValue("ProgramDirectory").ToString();
                     if (Directory.Exists(dir))
                     {
                        miList.Add(new MapInfoExecutable() { Version = int.Parse(ver), ProgramDirectory = dir, Type = type });
                     }
                  }
               }
            }
         }

         return miList;
      }

      public bool StartCynoDor(MapInfoExecutable miExecutable)
      {
         // With MapInfo already running, it is made visible, the MapBasic statement for window
         // 1011 is sent, and the add-on or the plug-in file is opened depending on whether the
         // add-on is loaded. Every path returns true.
         if (GetMapInfoProcess() != null)
         {
            if (!Visible) Visible = true;
            MIdo("Set Window 1011 Max");
            if (!CynoDorIsRunning())
            {
               Globals.AppInfo.UserSettings.LoginType = CynoDorIni.LoginTypeEnum.MapInfoLogin;
               Process.Start(Path.Combine(Globals.AppInfo.AppPath, "Project.mbx"));
               return true;
            }
            else
            {
               Globals.AppInfo.UserSettings.LoginType = CynoDorIni.LoginTypeEnum.PlugIn;
               Process.Start(Path.Combine(Globals.AppInfo.AppPath, "CynoDor.PlugIn.Main.mbx"));
               return true;
            }
         }
         else
         {
           Globals.AppInfo.UserSettings.LoginType = CynoDorIni.LoginTypeEnum.MapInfoLogin;
           // No process yet: the given executable is started with "-nosplash" and the quoted
           // add-on path.
           Process.Start(miExecutable.FullName, "-nosplash " + GetCynoDorPath());
            return true;
         }
      }
      #endregion

      private List<string> _runningApplications;
  }
}
