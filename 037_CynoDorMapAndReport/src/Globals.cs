/*
 * Holds application-wide state behind a lazily created single instance: the GIS entry point, the
 * INI file under the roaming application-data folder, the located program directory, help
 * launching and assembly details. Static properties pass straight through to the user-scoped
 * Properties.Settings and save them on every set, so values written at startup or from the UI
 * survive restarts. Settings and CynoDorPath read from the INI file, so its folder must be
 * creatable under the application-data directory.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using CynoDor.Contracts;
using CynoDor.Extensions;
using CynoDor.Gis;
using CynoDor.Shared.Tools;

namespace CynoDor.MapAndReport
{
  internal class Globals : IAppInfo
  {
    public static Globals GetInfo => _globals ?? (_globals = new Globals());

    static Globals _globals;
    Globals()
    {
      // Makes the current culture the default FrameworkElement language, so bound numbers and
      // dates format with it, and lets tooltips show on disabled controls; any failure here is
      // swallowed so construction still succeeds.
      try
      {
        FrameworkElement.LanguageProperty.OverrideMetadata(
          typeof (FrameworkElement),
          new FrameworkPropertyMetadata(XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)));

        ToolTipService.ShowOnDisabledProperty.OverrideMetadata(typeof (FrameworkElement),
          new FrameworkPropertyMetadata(true));
      }
      catch
      {
      }
    }

    public CynoDor.Contracts.Gis.IGisMain Gis(bool reinit = false)
    {
      // A new MainGis is built on first use or when reinit is true; otherwise the same instance is
      // returned.
      if ((object) _gis == null || reinit)
        _gis = new MainGis(new CynoDor.Gis.MapInfo.Data(), new CynoDor.Gis.MapInfo.Application());
      return _gis;
    }
    
    /// <summary>
    /// Reads the instance built by Gis, so Gis must have run first; the cast yields null if the GIS
    /// application is of another type.
    /// </summary>
    public CynoDor.Gis.MapInfo.Application MiApplicationGis => _gis.GisApplication as CynoDor.Gis.MapInfo.Application;

    MainGis _gis;

    public GeoASINI Settings => _settings ?? (_settings = new GeoASINI(Ini));
    GeoASINI _settings;

    public string AppName
    {
      get
      {
        var attribute =
          Assembly.GetExecutingAssembly().GetCustomAttributes(typeof (AssemblyTitleAttribute), false)[
            0] as AssemblyTitleAttribute;
        return attribute != null ? attribute.Title : null;
      }
    }

    public string AppPath => Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
    public string LogPath => Path.Combine(AppPath, "log");

    public string ComputerName => Environment.MachineName;

    public string UserName => Thread.CurrentPrincipal.Identity.Name;

    public string SessionId => "";

    public IniFile Ini => _ini ?? (_ini = new IniFile(Path.Combine(GetAppDataPath(), "CynoDor.ini")));
    IniFile _ini;

    string _appPath = null;
    public string CynoDorPath
    {
      get
      {
        // The resolved path is cached once non-empty; an empty result is not reused, so the search
        // runs again on the next read.
        if (_appPath.IsNotEmpty())
          return _appPath;

        try
        {
          string path = AppPath;

          // Checks the application folder and at most two parent levels for CynoDor*.mbx.
          // Example: app in X\bin\Release checks Release, bin, then X.
          for (int i = 0;
            ((ICollection) new DirectoryInfo(path).GetFiles("CynoDor*.mbx")).Count == 0 && i < 2;
            path = Path.GetFullPath(Path.Combine(path, "..")), i++)
            ;

          // After the loop, path is the first folder holding a match or the second parent; this
          // second check keeps that folder only if it really contains a match.
          if (((ICollection) new DirectoryInfo(path).GetFiles("CynoDor*.mbx")).Count > 0)
            _appPath = path;
        }
        catch
        {
        }

        // When the search found nothing or failed on folder access, the directory saved in the INI
        // file is used instead.
        if (_appPath.IsNull())
          _appPath = Settings.CynoDorDir;

        if (_appPath.IsNotEmpty())
          _appPath = _appPath.Trim();

        return _appPath;
      }

      set
      {
        if (_appPath == value)
          return;

        // Trimmed before storing so the INI file and the cache hold the same value the getter
        // would return.
        value = value.Trim();
        Settings.CynoDorDir = value;
        _appPath = value;
      }
    }

    public string HelpDirectory => Path.Combine(CynoDorPath, "Help");

    /// <summary>
    /// Concatenates major, minor and a trailing 0: version 7.6 gives "760", version 10.2 gives
    /// "1020", before conversion to an integer.
    /// </summary>
    public int HelpVersion
      => $"{Assembly.GetExecutingAssembly().GetVersion2().Major}{Assembly.GetExecutingAssembly().GetVersion2().Minor}0"
        .ConvertTo(760);

    /// <summary>
    /// Unlike the settings below, kept only in memory for the current run.
    /// </summary>
    public static bool IsDebug { get; set; } = false;

    public static bool ExportImageFiles
    {
      get { return Properties.Settings.Default.ExportImageFiles; }
      set
      {
        Properties.Settings.Default.ExportImageFiles = value;
        Properties.Settings.Default.Save();
      }
    }

    public static bool ExportTemplateFiles
    {
      get { return Properties.Settings.Default.ExportTemplateFiles; }
      set
      {
        Properties.Settings.Default.ExportTemplateFiles = value;
        Properties.Settings.Default.Save();
      }
    }

    public static string TemplatePath
    {
      get { return Properties.Settings.Default.TemplatePath; }
      set
      {
        Properties.Settings.Default.TemplatePath = value;
        Properties.Settings.Default.Save();
      }
    }

    public static string OutputPath
    {
      get { return Properties.Settings.Default.OutputPath; }
      set
      {
        Properties.Settings.Default.OutputPath = value;
        Properties.Settings.Default.Save();
      }
    }

    public static string DataFile
    {
      get { return Properties.Settings.Default.DataFile; }
      set
      {
        Properties.Settings.Default.DataFile = value;
        Properties.Settings.Default.Save();
      }
    }

    public static bool CenterReport
    {
      get { return Properties.Settings.Default.CenterReport; }
      set
      {
        Properties.Settings.Default.CenterReport = value;
        Properties.Settings.Default.Save();
      }
    }

    public static bool MultiReport
    {
      get { return Properties.Settings.Default.MultiReport; }
      set
      {
        Properties.Settings.Default.MultiReport = value;
        Properties.Settings.Default.Save();
      }
    }

    public static bool OpenAfterExport
    {
      get { return Properties.Settings.Default.OpenAfterExport; }
      set
      {
        Properties.Settings.Default.OpenAfterExport = value;
        Properties.Settings.Default.Save();
      }
    }

    /// <summary>
    /// The setter joins Item1 and Item2 with a '|', the same "name|pattern" form
    /// GetPatternFromString receives for the fixed entries below.
    /// </summary>
    public static Tuple<string, string> FilePattern
    {
      get { return Tools.Tools.GetPatternFromString(Properties.Settings.Default.FilePattern); }
      set
      {
        Properties.Settings.Default.FilePattern = $@"{value.Item1}|{value.Item2}";
        Properties.Settings.Default.Save();
      }
    }

    public static List<Tuple<string, string>> FilePatterns
    {
      get
      {
        // Three fixed choices, each a display name and a filename pattern separated by '|'.
        var data = new StringCollection()
        {
          "Nummeriert|#Name#-#Number#",
          "Zeitstempel|#Name#-#Timestamp#",
          "Spalte 1|#Name#-#Col1#"
        };

        return data.Cast<string>().Select(pattern => Tools.Tools.GetPatternFromString(pattern)).ToList();
      }
    }

    public static int Dpi
    {
      get { return Properties.Settings.Default.DPI; }
      set
      {
        Properties.Settings.Default.DPI = value;
        Properties.Settings.Default.Save();
      }
    }

    public void ShowHelp(int topicId, string helpConfigName = "CynoDor_MapAndReport")
    {
      var fileName = Path.Combine(HelpDirectory, "CynoDorHelp.exe");
      var toOnline = false;
      // Without the local help program, the online index for this help version and configuration
      // opens and topicId goes unused.
      toOnline = !File.Exists(fileName);

      if (toOnline)
        Process.Start($@"http://help.example/Help/{HelpVersion}/{helpConfigName}/index.html");
      else
      {
        var arguments = $@"-Config {helpConfigName} -TopicId {topicId}";
        if (HelpVersion > 0)
          arguments += $" -Version {HelpVersion}";

        Process.Start(new ProcessStartInfo(fileName, arguments)
        {
          WorkingDirectory = HelpDirectory
        });
      }
    }

    static string GetAppDataPath()
    {
      // Returns null when the folder can neither be found nor created, for instance when its root
      // drive is missing.
      var dir = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EVVAZO");
      return CreateDirectory(dir) ? dir : null;
    }

    /// <summary>
    /// Returns true if the folder already exists or was created; returns false for a null or empty
    /// path or when the path's root does not exist, in which case nothing is created.
    /// </summary>
    static bool CreateDirectory(string path)
    {
      if (string.IsNullOrEmpty(path))
        return false;

      if (Directory.Exists(path))
        return true;

      var directoryInfo = new DirectoryInfo(path);
      if (Directory.Exists(directoryInfo.Root.ToString()))
        directoryInfo.Create();
      else
        return false;

      return true;
    }

    public string AppVersion
      => "";
  }
}
