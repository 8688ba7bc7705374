/*
 * Wraps an IMapInfoPro instance and runs MapBasic text through it. Eval and its typed variants
 * swallow failures and return a default, while Exec logs each failure and can rethrow it. The Info
 * classes call back into these methods. This class hands them out through cached accessors that
 * keep one instance of each kind and replace it when the requested name or window id changes.
 * Static helpers find the installation folder from the registry or the app settings, and
 * GetTablesOfFrontWindow combines the window and mapper wrappers to list the tables behind the
 * front window.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using CynoDor.Extensions;
using MapInfo.Types;
using Microsoft.Win32;

namespace CynoDor.Gis.MapInfo64
{
    public class MapInfoGis
    {
        public MapInfoGis(IMapInfoPro mapInfoProfessional)
        {
            MapInfoProfessional = mapInfoProfessional;
        }

        public IMapInfoPro MapInfoProfessional { get; }

        public bool IsDebug { get; set; }

        public bool IsRuntime => SystemInfo.IsRuntime;

        public Version Version => SystemInfo.Version;

        public int FrontWindowId => EvalInt("FrontWindow()");

        /// <summary>
        /// Evaluates FrontWindow() again on every read and throws when the id is not positive,
        /// meaning no window is in front, so callers check FrontWindowId first.
        /// </summary>
        public WindowType FrontWindowType
        {
            get
            {
                var id = FrontWindowId;
                if (id > 0)
                    return MapInfoProfessional.Windows.FromId(id).WindowType;
                throw new Exception("invalid window");
            }
        }

        public const string ConstMapInfoStyleResources = "MapInfo.StyleResources";

        private TableInfo _tableInfo;
        /// <summary>
        /// Only the last TableInfo is kept: the same name returns that same object and another name
        /// replaces it. Alternating between two names therefore creates a new object on each call,
        /// and older references stay detached from the cache.
        /// </summary>
        public TableInfo Table(string name)
        {
            if (_tableInfo == null || _tableInfo.Name != name)
            {
                _tableInfo = new TableInfo(name, this);
            }
            return _tableInfo;
        }

        private MapperInfo _mapperInfo;
        /// <summary>
        /// The comparison uses WindowId, which MapperInfo replaces with the front window id when
        /// constructed with an id below 1. A later Map(0) then no longer matches and builds a new
        /// object.
        /// </summary>
        public MapperInfo Map(int windowId)
        {
            if (_mapperInfo == null || _mapperInfo.WindowId != windowId)
            {
                _mapperInfo = new MapperInfo(windowId, this);
            }
            return _mapperInfo;
        }

        private WindowsInfo _windowsInfo;
        public WindowsInfo Windows => _windowsInfo ?? (_windowsInfo = new WindowsInfo(this));

        private WindowInfo _windowInfo;
        public WindowInfo Window(int id)
        {
            if (_windowInfo == null || _windowInfo.WindowId != id)
            {
                _windowInfo = new WindowInfo(id, this);
            }
            return _windowInfo;
        }

        private SelectionInfo _selectionInfo;
        /// <summary>
        /// Created with a null name, since SelectionInfo computes its own Name.
        /// </summary>
        public SelectionInfo Selection => _selectionInfo ?? (_selectionInfo = new SelectionInfo(null, this));

        private SystemInfo _systemInfo;
        public SystemInfo SystemInfo => _systemInfo ?? (_systemInfo = new SystemInfo(this));

        public void Print(string message, string category = null, bool addTimeStamp = false)
        {
            // The category and an optional timestamp are prefixed, and inner double quotes are
            // doubled so the text stays one MapBasic string literal: say "hi" becomes Print "say
            // ""hi""". Failures are only logged.
            var final = string.IsNullOrEmpty(category) ? message : $@"{category.Highlight()} {message}";
            if (addTimeStamp)
                final = $@"{DateTime.Now.ToString("HH:mm:ss.fff").Highlight()} {final}";

            Exec($@"Print ""{final.Replace("\"", "\"\"")}""", false);
        }

        public void PrintDebug(string message, string category = null)
        {
        }

        public void ShowNotification(string message, string title)
        {
            MapInfoProfessional.ShowNotification(new NotificationObject
            {
                Title = title,
                Message = message
            });
        }

        /// <summary>
        /// Any exception from MapInfo, such as a syntax error, returns defaultValue, which is null
        /// unless a value is given.
        /// </summary>
        public string Eval(string command, string defaultValue = null)
        {
            try
            {
                return MapInfoProfessional.EvalMapBasicCommand(command);
            }
            catch
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Parsing uses int.TryParse in the current culture, so a null, empty or non-integer result
        /// such as 3.5 gives defaultValue.
        /// </summary>
        public int EvalInt(string command, int defaultValue = 0)
        {
            try
            {
                var mi = Eval(command);
                if (!string.IsNullOrEmpty(mi))
                    if (int.TryParse(mi, out int val))
                    {
                        return val;
                    }
            }
            catch
            {
                return defaultValue;
            }

            return defaultValue;
        }

        /// <summary>
        /// A non-empty result goes through the ConvertTo extension with defaultValue and the
        /// invariant culture, while a null or empty result returns defaultValue directly.
        /// </summary>
        public double EvalDouble(string command, double defaultValue = 0)
        {
            try
            {
                var mi = Eval(command);
                if (!string.IsNullOrEmpty(mi))
                {
                    return mi.ConvertTo(defaultValue, CultureInfo.InvariantCulture);
                }
            }
            catch
            {
                return defaultValue;
            }

            return defaultValue;
        }

        /// <summary>
        /// Errors are written to the console first and then rethrown only when throwException is
        /// true.
        /// </summary>
        public void Exec(string command, bool throwException = true)
        {
            try
            {
                MapInfoProfessional.RunMapBasicCommand(command, IsDebug);
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
                if (throwException)
                    throw;
            }
        }

        /// <summary>
        /// A null or empty result gives false and text starting with t or T gives true. Any other
        /// text, such as F, gives defaultValue.
        /// </summary>
        public bool EvalBool(string command, bool defaultValue = false)
        {

            try
            {
                var mi = Eval(command);
                if (string.IsNullOrEmpty(mi))
                {
                    return false;
                }

                if (mi.StartsWith("t", StringComparison.CurrentCultureIgnoreCase))
                    return true;
            }
            catch
            {
                return defaultValue;
            }

            return defaultValue;
        }

        /// <summary>
        /// Unlike the Eval helpers, this calls MapInfo and int.Parse directly, so any failure
        /// propagates to the caller.
        /// </summary>
        public int NumTables => int.Parse(MapInfoProfessional.EvalMapBasicCommand("NumTables()"));

        public void CloseAll()
        {
            MapInfoProfessional.Catalog.CloseAllTables(true);
        }

        /// <summary>
        /// With majorVersion 0 the key read is SOFTWARE\MapInfo\MapInfo\Professional, and a value
        /// of 17 appends \1700 to that key.
        /// </summary>
        public static string GetMapInfoDirectory(int majorVersion = 0)
        {
            var registry = Registry.LocalMachine;

            var v = majorVersion == 0 ? "" : $@"\{majorVersion}00";

            var key = registry.OpenSubKey($@"SOFTWARE\MapInfo\MapInfo\Professional{v}");
            var environmentDirectory = key?.GetValue("ProgramDirectory").ToString();
            // Without the registry entry (Mono) the program's setting MapInfoDirectory points at the folder.
            return environmentDirectory ?? System.Configuration.ConfigurationManager.AppSettings["MapInfoDirectory"];
        }

        public static string GetMapInfoExe(int majorVersion = 0)
        {
            return Path.Combine(GetMapInfoDirectory(majorVersion), "MapInfoPro.exe");
        }

        public static string GetMapInfoStyleResourcesPath()
        {
            string environmentDirectory = GetMapInfoDirectory();
            return Path.Combine(environmentDirectory, "MapInfo.StyleResources.dll");
        }

        /// <summary>
        /// Reads the product version from the executable of the unversioned installation entry, so
        /// unlike the Version property it does not query a running instance.
        /// </summary>
        public static Version GetVersion() => new Version(FileVersionInfo.GetVersionInfo(GetMapInfoExe()).ProductVersion);

        public List<TableInfo> GetTablesOfFrontWindow()
        {
            var result = new List<TableInfo>();

            // FrontWindowId is evaluated again below, so each read reflects whichever window is in
            // front at that moment.
            if (FrontWindowId <= 0)
                return result;

            switch (FrontWindowType)
            {
                case WindowType.Mapper:
                    result = Map(FrontWindowId).Tables;
                    break;

                // For a browser, the WindowInfo Table attribute gives the alias it shows. Any
                // other window type leaves the list empty.
                case WindowType.Browser:
                    var mi = Window(FrontWindowId).Table;
                    var info = Table(mi);
                    result.Add(info);
                    break;
            }

            return result;
        }

        /// <summary>
        /// showErrMsg becomes Exec's throwException, and mode current is appended only when
        /// modeCurrent is true.
        /// </summary>
        public void StartApplication(string appFileName, bool showErrMsg = true, bool modeCurrent = false)
        {
            Exec($"Run Application {HandleQuotes(appFileName)}" + (modeCurrent ? " mode current" : ""), showErrMsg);
        }

        public void EndApplication(string appName, bool showErrMsg = true)
        {
            // The name passes through EnsureEndsWith with .mbx before it is quoted.
            Exec($"Terminate Application {HandleQuotes(appName.EnsureEndsWith(".mbx"))}", showErrMsg);
        }

        /// <summary>
        /// Wraps val in double quotes and doubles any inner quotes, so a"b becomes "a""b". A null
        /// val gives a pair of quotes with nothing between them.
        /// </summary>
        public string HandleQuotes(string val)
        {
            return $"\"{val?.Replace("\"", "\"\"")}\"";
        }
    }
}
