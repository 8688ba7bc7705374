using System;
using System.Globalization;
using System.IO;
using CynoDor.Contracts;
using CynoDor.Gis.MapInfo64;
using CynoDor.GeoTracker.Types;
using static CynoDor.GeoTracker.Types.Data;
using CynoDor.GeoTracker.Views;
using CynoDor.Project.Contracts.Debug;
using CynoDor.Project.Contracts.Enums;
using CynoDor.RibbonSDK;
using CynoDor.Shared.Tools;
using CynoDor.SharedUI.Services;
using CynoDor.SharedUI.Services.Contracts;
using MapInfo.Types;

namespace CynoDor.GeoTracker
{
    /// <summary>
    /// Collects all global data like the MapInfo Application type etc...
    /// </summary>
    public class Globals : CynoDor.Project.Contracts.Globals
    {
        /// <summary>
        /// The lazy singleton is not thread-safe; the first access to Info constructs it.
        /// </summary>
        private static Globals _globals;

        #region Properties
        /// <summary>
        /// An instance of MapInfo Application
        /// </summary>
        public IMapInfoPro MiPro { get; private set; }

        /// <summary>
        /// MapInfoGis as an API
        /// </summary>
        public MapInfoGis MiGis { get; private set; }

        /// <summary>
        /// Gets the Addin (like GeoTraxApp)
        /// </summary>
        public Addin Addin { get; private set; }

        /// <summary>
        /// Is Debug-Mode
        /// </summary>
        public bool IsDebug { get; private set; }

        #endregion

        /// <summary>
        /// Private ctor. For init per <see cref="Init"/>
        /// </summary>
        private Globals()
        {
            GlobalsType = AppType.Ribbon;
            // Computed here and again in Init, because Init runs on an instance that already
            // exists.
            IsDebug = this.UserSettings.DebugType != DebugType.None;

            // Services must be registered before any GetService call, including MessageBox.
            ServiceManager.RegisterDefaultServices();
            InitGlobals(this);
        }
        /// <summary>
        /// The first access creates the instance, but MiPro, MiGis and Addin stay null until Init
        /// is called.
        /// </summary>
        public static Globals Info => _globals ?? (_globals = new Globals());

        #region Init

        /// <summary>
        /// Initializes the Globals singleton
        /// </summary>
        /// <param name="miPro">instance of MapInfoPro Type</param>
        /// <param name="gis"></param>
        /// <param name="addin">The ribbon addin from <see cref="CynoDor.RibbonSDK"/></param>
        public void Init(IMapInfoPro miPro, MapInfoGis gis, Addin addin)
        {
            this.MiPro = miPro;
            this.MiGis = gis;
            this.Addin = addin;
            this.IsDebug = this.UserSettings.DebugType != DebugType.None;
        }

        #endregion

        #region Stettings

        private const string IniCategory = "GeoTracker";

        /// <summary>
        /// TrackingType
        /// </summary>
        public LogTypeEnum TrackingType
        {
            // Enum.Parse throws when the stored value is not a LogTypeEnum name; the default is
            // Circle.
            get { return (LogTypeEnum)Enum.Parse(typeof(LogTypeEnum), this.UserSettings.GetString(IniCategory, "TrackingType", LogTypeEnum.Circle.ToString())); }
            set { this.UserSettings.WriteString(IniCategory, "TrackingType", value.ToString()); }
        }

        /// <summary>
        /// Tracking symbol style
        /// </summary>
        public string TrackingSymbolStyle
        {
            get { return this.UserSettings.GetString(IniCategory, "TrackingSymbolStyle", $"Symbol(34,255,18)"); }
            set { this.UserSettings.WriteString(IniCategory, "TrackingSymbolStyle", value); }
        }

        /// <summary>
        /// Tracking line style
        /// </summary>
        public string TrackingLineStyle
        {
            get { return this.UserSettings.GetString(IniCategory, "TrackingLineStyle", $"Pen(1,2,16711680)"); }
            set { this.UserSettings.WriteString(IniCategory, "TrackingLineStyle", value); } 
        }

        /// <summary>
        /// Tracking Pen/BrushStyle
        /// </summary>
        public string TrackingPenBrushStyle
        {
            get { return this.UserSettings.GetString(IniCategory, "TrackingPenBrushStyle", $"Pen(1,2,16711680) Brush(16,16711680)"); }
            set { this.UserSettings.WriteString(IniCategory, "TrackingPenBrushStyle", value); }
        }

        /// <summary>
        /// Tracking Point Tolerance in View Units
        /// </summary>
        public double TrackingTolerance
        {
            // An empty or non-numeric stored value falls back to 1.0; reading and writing use the
            // invariant culture so "0.5" round-trips across locales.
            get { return this.UserSettings.GetString(IniCategory, "TrackingTolerance", "").ConvertTo(1.0, CultureInfo.InvariantCulture); }
            set { this.UserSettings.WriteString(IniCategory, "TrackingTolerance", value.ToString(CultureInfo.InvariantCulture)); }
        }

        /// <summary>
        /// Recording Folder
        /// </summary>
        public string RecordingFolder
        {
            // Defaults to the user's temp folder when no folder is stored.
            get { return this.UserSettings.GetString(IniCategory, "RecordingFolder", Path.GetTempPath()); }
            set { this.UserSettings.WriteString(IniCategory, "RecordingFolder", value); }
        }


        /// <summary>
        /// RecordingType
        /// </summary>
        public LogTypeEnum RecordingType
        {
            // Throws for an unknown stored name, just as TrackingType does; the default is Symbol.
            get { return (LogTypeEnum)Enum.Parse(typeof(LogTypeEnum), this.UserSettings.GetString(IniCategory, "RecordingType", LogTypeEnum.Symbol.ToString())); }
            set { this.UserSettings.WriteString(IniCategory, "RecordingType", value.ToString()); }
        }
        /// <summary>
        /// Recording symbol style
        /// </summary>
        public string RecordingSymbolStyle
        {
            get { return this.UserSettings.GetString(IniCategory, "RecordingSymbolStyle", $"Symbol(34,16711680,18)"); }
            set { this.UserSettings.WriteString(IniCategory, "RecordingSymbolStyle", value); }
        }

        /// <summary>
        /// Recording line style
        /// </summary>
        public string RecordingLineStyle
        {
            get { return this.UserSettings.GetString(IniCategory, "RecordingLineStyle", $"Pen(3,2,16711680)"); }
            set { this.UserSettings.WriteString(IniCategory, "RecordingLineStyle", value); }
        }

        /// <summary>
        /// Recording Pen/BrushStyle
        /// </summary>
        public string RecordingPenBrushStyle
        {
            get { return this.UserSettings.GetString(IniCategory, "RecordingPenBrushStyle", $"Pen(3,2,16711680) Brush(5,32768)"); }
            set { this.UserSettings.WriteString(IniCategory, "RecordingPenBrushStyle", value); }
        }

        /// <summary>
        /// Auto re-center map
        /// </summary>
        public bool AutoRecenter
        {
            get { return this.UserSettings.GetBoolean(IniCategory, "AutoRecenter", true); }
            set { this.UserSettings.WriteBoolean(IniCategory, "AutoRecenter", value); }
        }

        private bool? _printDebug;
        /// <summary>
        /// Is the level of debug output and protocol writing enabled?
        /// </summary>
        public bool PrintDebug
        {
            get
            {
                // Read from settings once, then cached; the setter updates both the cache and the
                // stored value.
                this._printDebug = this._printDebug ?? this.UserSettings.GetBoolean(IniCategory, "PrintDebug", true);
                return this._printDebug.Value;
            }
            set
            {
                this._printDebug = value;
                this.UserSettings.WriteBoolean(IniCategory, "PrintDebug", value);
            }
        }

        /// <summary>
        /// Returns an instance of the service with the given type
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public static T GetService<T>() where T : IService
        {
            return ServiceManager.GetService<T>();
        }

        #endregion

        #region Dependency Properties

        /// <summary>
        /// Lazily creates a file-based debug log with one file per session id.
        /// </summary>
        public Debug Debug => this._debug ?? (this._debug = new Debug(this, DebugType.File, "", $"geoTrackerDebug-{this.SessionId}.txt", false));

        public IMessageBoxService MessageBox => GetService<IMessageBoxService>();

        private CultureInfo _cultureInfo;
        /// <summary>
        /// Gets the culture of the operating system
        /// </summary>
        public CultureInfo CultureInfo => this._cultureInfo ?? (this._cultureInfo = this.MiGis.SystemInfo.OsCulture);

        #endregion

        #region GetResourceString

        /// <summary>
        /// Gets the string in the GeoTrackerResources-dictionary
        /// </summary>
        /// <param name="key"></param>
        /// <param name="defaultvalue"></param>
        /// <returns></returns>
        public string GetResourceString(UiResourceKey key, string defaultvalue = "")
        {
            // Resource lookups go through the add-in, so they need Init to have set Addin.
            return this.Addin.GetResourceString(key.ToString(), defaultvalue);
        }
        #endregion
    }
}
