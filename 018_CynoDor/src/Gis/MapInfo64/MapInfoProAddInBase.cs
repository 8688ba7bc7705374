/*
 * Base add-in for MapInfo Pro: Initialize stores the host, looks up the MapBasic application by
 * the mbx name, wires up events and sets Name and Version. Print sends text to the host through
 * the static field that Initialize sets, so Initialize has to run first.
 */
using System;
using MapInfo.Events;
using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// the basic class for the add-in:
    /// keeps the MapInfo Pro application, the MapBasic application and the shared MapInfo events;
    /// Initialize can be overridden
    /// </summary>
    public class MapInfoProAddInBase : IMapInfoProAddIn
    {
        /// <summary>
        /// Static, so it is shared by every instance of this class and its subclasses; each call to
        /// Initialize overwrites it.
        /// </summary>
        protected static IMapInfoPro MapInfoApplication;
        protected IMapInfoEvents MapInfoEvent;

        public virtual void Initialize(IMapInfoPro mapInfoApplication, string mbxName)
        {
            // UriParser.Register throws when the "pack" scheme is already registered; the empty
            // catch lets Initialize continue in that case.
            try
            {
                //this may not be necessary anymore
                UriParser.Register(new GenericUriParser(GenericUriParserOptions.GenericAuthority), "pack",
                    -1);
            }
            catch (Exception)
            {
            }

            MapInfoApplication = mapInfoApplication;

            ThisApplication = MapInfoApplication.GetMapBasicApplication(mbxName);

            MapInfoEvent = MapInfoEvents.InitializeEvents(mapInfoApplication, ThisApplication);

            // "C:\AddIns\Tool.mbx" gives "Tool".
            Name = System.IO.Path.GetFileNameWithoutExtension(mbxName);
            // Uses the MapBasic global "VersionAddIn" when its value is not null; otherwise it
            // falls back to the file version of the executing assembly.
            Version = ThisApplication.GetGlobalVariable("VersionAddIn").Value ??
                         AssemblyExtensions.GetFileVersion(System.Reflection.Assembly.GetExecutingAssembly());

            Debug($"app domain id {AppDomain.CurrentDomain.Id}, mbxname {ThisApplication.Name}");
        }

        public virtual void Unload()
        {
            
        }

        public IMapBasicApplication ThisApplication { get; set; }

        public string Name { get; private set; }
        public string Description { get; private set; }
        public string Version { get; private set; }

        internal void SetDescription(string description)
        {
            Description = description;
        }

        public void About()
        {
        }

        public void Help()
        {
        }

        public void Print(string message)
        {
            // Doubling the quotes escapes them inside the MapBasic string literal: say "hi"
            // becomes print "say ""hi"""; a null message prints "".
            MapInfoApplication.RunMapBasicCommand("print \"" + message?.Replace("\"", "\"\"") + "\"", false);
        }

        public void Debug(string message)
        {
        }

    }
}
