using MapInfo.Events;
using MapInfo.Types;
using CynoDor.Extensions;
using System;
using System.IO;
using System.Reflection;
using System.Windows;
using CynoDor.Gis.MapInfo64.Contracts;

namespace CynoDor.Gis.MapInfo64.AddIn
{
    public class MapInfoProAddInBase : IMapInfoProAddIn
    {
        #region Properties - protected

        /// <summary>
        /// The map info application.
        /// </summary>
        protected static IMapInfoPro MapInfoApplication;

        /// <summary>
        /// The map info event.
        /// </summary>
        protected IMapInfoEvents MapInfoEvent;

        private MapInfoGis _gis;

        #endregion

        #region Initialize

        public virtual void Initialize(IMapInfoPro mapInfoApplication, string mbxName)
        {
            // Add this to Workspaces so we have a Workspace Uri parser
            try
            {
                UriParser.Register(new GenericUriParser(GenericUriParserOptions.GenericAuthority), "pack", -1);
            }
            catch (Exception)
            {
            }
            MapInfoApplication = mapInfoApplication;
            ThisApplication = MapInfoApplication.GetMapBasicApplication(mbxName);
            MapInfoEvent = MapInfoEvents.InitializeEvents(mapInfoApplication, ThisApplication);
            Name = System.IO.Path.GetFileNameWithoutExtension(mbxName);

            try
            {
                Version = ThisApplication.GetGlobalVariable("VersionAddIn").Value;
            }
            catch (Exception)
            {
                Version = Assembly.GetExecutingAssembly().GetFileVersion();
            }

            PreMi1903 = Gis.Version < new Version(19, 0, 3);

            Debug($"app domain id {AppDomain.CurrentDomain.Id}, mbxname {this.ThisApplication.Name}");

            MapInfoEvent.MapInfoProExiting += this.MapInfoExiting;
            this.MapInfoEvent.WorkspacesOpened += this.MapInfoWorkspaceOpened;
        }

        #endregion

        #region Events

        /// <summary>
        /// Occurs if MapInfo gets closed.
        /// </summary>
        /// <param name="sender">sender.</param>
        /// <param name="e">e.</param>
        public virtual void MapInfoExiting(object sender, MapInfoProExitingEventArgs e)
        {
        }

        /// <summary>
        /// Occurs if Workspace is opened
        /// </summary>
        /// <param name="sender">sender.</param>
        /// <param name="e">e.</param>
        public virtual void MapInfoWorkspaceOpened(object sender, WorkSpaceEventArgs e)
        {
        }

        /// <summary>
        /// Occurs if AddIn should leave MapInfo
        /// </summary>
        public virtual void Unload()
        {
        }

        #endregion

        #region Public

        /// <summary>
        /// Gets or sets the this application.
        /// </summary>
        public IMapBasicApplication ThisApplication { get; set; }
        /// <summary>
        /// Gets the name.
        /// </summary>
        public string Name { get; private set; }
        /// <summary>
        /// Gets the description.
        /// </summary>
        public string Description { get; private set; }
        /// <summary>
        /// Gets the version.
        /// </summary>
        public string Version { get; private set; }

        /// <summary>
        /// Gets the tab developer name.
        /// </summary>
        public static string TabDeveloperName { get; protected set; }

        public bool PreMi1903 { get; set; }

        /// <summary>
        /// Gets the GIS wrapper of the map info application, created on first use.
        /// </summary>
        protected MapInfoGis Gis
        {
            get
            {
                return _gis ?? (_gis = new MapInfoGis(MapInfoApplication));
            }
        }

        /// <summary>
        /// Abouts this instance.
        /// </summary>
        public void About()
        {
        }

        public void Help()
        {
        }

        #endregion

        #region Protected

        /// <summary>
        /// Sets the description.
        /// </summary>
        /// <param name="description">The description.</param>
        internal void SetDescription(string description)
        {
            Description = description;
        }
        #endregion

        #region Logging

        public void Print(string message, bool addTimeStamp = false)
        {
            if (addTimeStamp)
            {
                message = DateTime.Now.ToString("HH:mm:ss.fff").Highlight() + " " + message;
            }
            MapInfoApplication.RunMapBasicCommand("print \"" + message?.Replace("\"", "\"\"") + "\"");
        }

        public void Debug(string message)
        {
        }
        #endregion
    }
}
