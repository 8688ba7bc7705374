/*
 * Defines the add-in contract and a base class that keeps host references in static properties for
 * the whole add-in. Initialize registers the pack URI scheme if needed, stores the application,
 * its MapBasic application and the event hub, resolves the temp and app-data folders with
 * fallbacks, and logs a start event. LogEvent and PathToUri are static helpers used by derived
 * classes. The statics stay null until Initialize runs, so overrides call the base method first.
 */
using MapInfo;
using MapInfo.Events;
using MapInfo.Types;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows;

namespace MarketplaceClient
{
    public interface IMapInfoProAddIn
    {
        void Initialize(IMapInfoPro mapInfoApplication, String mbxname);

        void Unload();
    }

    public class MapInfoProAddInBase : IMapInfoProAddIn
    {
        #region Add-in managed instances / references
        /// <summary>
        /// Provides references to this running instance of the MapInfo Pro executable
        /// and its managed representation.
        /// </summary>
        public static IMapInfoPro MapInfoApplication { get; private set; }
        /// <summary>
        /// Provides recognized MapInfo Pro system events, methods and properties.
        /// </summary>
        public static IMapInfoEvents MapInfoEvents { get; private set; }
        /// <summary>
        /// Provides references to the MapBasic application that's running within
        /// MapInfo Pro
        /// </summary>
        public static IMapBasicApplication ThisApplication { get; private set; }
        /// <summary>
        /// The MapBasic application name of this add-in.
        /// </summary>
        public static string MbxName { get; private set; }
        #endregion


        public virtual void Initialize(IMapInfoPro mapInfoApplication, string mbxname)
        {
            MbxName = mbxname;
            try
            {
                if (!UriParser.IsKnownScheme("pack"))
                {
                    UriParser.Register(new GenericUriParser(GenericUriParserOptions.GenericAuthority), "pack", -1);
                }
            }
            finally
            {
                // These assignments are in finally, so they happen even if scheme registration
                // throws; that exception still propagates afterwards.
                MapInfoApplication = mapInfoApplication;
                ThisApplication = mapInfoApplication.GetMapBasicApplication(mbxname);
                MapInfoEvents = MapInfo.Events.MapInfoEvents.InitializeEvents(MapInfoApplication, ThisApplication);
            }
            // A null or empty result from the MapBasic evaluation falls back to the system temp
            // path.
            TempFolderPath = MapInfoApplication.EvalMapBasicCommand("SessionInfo(7)");
            if (string.IsNullOrEmpty(TempFolderPath))
            {
                TempFolderPath = Path.GetTempPath();
            }
            // A null or empty result falls back to the directory holding this assembly.
            AppDataFolderPath = MapInfoApplication.EvalMapBasicCommand("GetFolderPath$(-1)");
            if (string.IsNullOrEmpty(AppDataFolderPath))
            {
                AppDataFolderPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            }
            LogEvent(Constants.initEvent);
        }

        public static string TempFolderPath { get; private set; }

        public static string AppDataFolderPath { get; private set; }

        /// <summary>
        /// Used only for its Dispatcher, which belongs to the thread that first initialised this
        /// class's statics.
        /// </summary>
        public static FrameworkElement Ui = new FrameworkElement();

        public virtual void Unload()
        {
        }

        public static void LogEvent(string eventType, Dictionary<string, string> eventDetails = null)
        {
            // Invoke is synchronous, so the caller waits until the host has logged; before
            // Initialize, the null-conditional call does nothing.
            Ui?.Dispatcher?.Invoke(delegate
            {
                MapInfoApplication?.LogEvent(MbxName, eventType, eventDetails);
            });
        }

        public static Uri PathToUri(string uri)
        {
            // Returns null for a string that Uri cannot parse, so callers receive a null icon
            // instead of an exception.
            try { return new Uri(uri, uriKind: UriKind.RelativeOrAbsolute); } catch (Exception) { return null; }
        }
    }
}
