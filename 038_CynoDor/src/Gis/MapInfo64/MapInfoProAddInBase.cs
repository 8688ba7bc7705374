using System;
using System.IO;
using System.Reflection;

using MapInfo.Events;
using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64
{
    public class MapInfoProAddInBase : IMapInfoProAddIn
    {
        /// <summary>
        /// Static, so every add-in instance in this AppDomain shares it, and the last Initialize
        /// call sets it.
        /// </summary>
        protected static IMapInfoPro MapInfoApplication;
        protected IMapInfoEvents MapInfoEvent;

        public virtual void Initialize(IMapInfoPro mapInfoApplication, string mbxName)
        {
            // AppDomain bug: if MapBasic program target framework is set to at least 4.0 then the unsupported pack URI registration (WPF) throws an exception in validate AppDomain. 
            // Somehow we reached this state, so we ignore the exception.. see http://connect.microsoft.com/VisualStudio/feedback/details/697858/unsupported-pack-uri-registration-in-validate-appdomain-for-gacd-assemblies
            try
            {
                // The port -1 registers the pack scheme with no default port.
                UriParser.Register(new GenericUriParser(GenericUriParserOptions.GenericAuthority), "pack", -1);
            }
            catch (Exception) { }

            MapInfoApplication = mapInfoApplication;
            // ThisApplication must be set before the next lines, which use it for events, the
            // version and the debug message.
            ThisApplication = MapInfoApplication.GetMapBasicApplication(mbxName);
            MapInfoEvent = MapInfoEvents.InitializeEvents(mapInfoApplication, ThisApplication);
            Name = Path.GetFileNameWithoutExtension(mbxName);
            // When the MapBasic global VersionAddIn has a null value, the executing assembly's
            // file version is used instead.
            Version = ThisApplication.GetGlobalVariable("VersionAddIn").Value ?? Assembly.GetExecutingAssembly().GetFileVersion();

            Debug(String.Format("app domain id {0}, mbxname {1}", AppDomain.CurrentDomain.Id, ThisApplication.Name));
        }

        public virtual void Unload()
        {
            // in a derived class: clean up things you've created and free memory
        }

        public IMapBasicApplication ThisApplication { get; set; }
        public string Name { get; private set; }
        public string Description { get; private set; }
        public string Version { get; private set; }

        public void About()
        {
            // in a derived class: link to About.html page or show a message box
        }

        public void Help()
        {
            // in a derived class: link to general help documentation
        }

        internal void SetDescription(string description)
        {
            this.Description = description;
        }

        /// <summary>
        /// Prints the given message to the MapBasic output window.
        /// </summary>
        public void Print(string message)
        {
            // Double quotes are doubled so that the message stays one MapBasic string literal,
            // e.g. say "hi" becomes print "say ""hi""". A null message prints an empty line.
            MapInfoApplication.RunMapBasicCommand("print \"" + (message ?? string.Empty).Replace("\"", "\"\"") + "\"");
        }

        public void Debug(string message)
        {
        }
    }
}
