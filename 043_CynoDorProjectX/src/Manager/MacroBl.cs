/*
 * Builds and updates stored macros from the current state of the GIS map. A style macro comes from
 * a MapBasic subroutine that writes a temp file, a named view is a command string built from the
 * map's coordinate system, center, zoom and units, and a theme macro comes from the thematic
 * layers. The public methods first set the MacroType (and, when creating, Group) properties, which
 * CreateDefaultMacro reads later, so the instance carries state from one call into the next. Each
 * create or refresh opens a data-store context, adds or loads the macro, sets its Text and saves.
 */
using IGisApplication = CynoDor.Contracts.Gis.IGisApplication;
using CynoDor.Project.Management.Shared;
using CynoDor.Project.Management.Shared.Extensions;
using CynoDor.Project.ManagementData;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace CynoDor.ProjectX.Manager
{
    public class MacroBl
    {
        /// <summary>
        /// Set at the start of each public call; CreateDefaultMacro reads it for the default base
        /// name and for the stored integer Type.
        /// </summary>
        private MacroTypeEnum MacroType { get; set; }
        /// <summary>
        /// Only CreateMacro sets this, so a refresh leaves whatever group the last create stored.
        /// </summary>
        private Group Group { get; set; }
        
        public void RefreshMacro(Macro macro)
        {
            MacroType = macro.MacroType;

            try
            {
                // Types without a case here return without touching the stored macro.
                switch (MacroType)
                {
                    case MacroTypeEnum.Style:
                        RefreshStyleMacro(macro);
                        break;
                    case MacroTypeEnum.NamedView:
                        RefreshNamedViewMacro(macro);
                        break;
                    case MacroTypeEnum.Theme:
                        RefreshThemeMacro(macro);
                        break;
                }
            }
            catch (Exception ex)
            {
                // Any failure in a refresh is rethrown with the macro name in the message and the
                // original as the inner exception.
                throw new Exception("Fehler beim Ändern des Macros " + macro.Name.Highlight(), ex);
            }
        }

        public Macro CreateMacro(MacroTypeEnum macroType, Group group, string name = "")
        {
            MacroType = macroType;
            Group = group;

            try
            {
                switch (MacroType)
                {
                    case MacroTypeEnum.Text:
                        return CreateTextMacro(name);

                    case MacroTypeEnum.NamedView:
                        return CreateNamedViewMacro(name);

                    case MacroTypeEnum.Style:
                        return CreateStyleMacro(name);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Fehler beim Hinzufügen eines " + MacroType.GetEnumDescription() + "-Macros", ex);
            }

            throw new NotImplementedException("Macros vom Typ " + MacroType.GetEnumDescription() + " können aktuell nicht hinzugefügt werden.");
        }

        private Macro CreateDefaultMacro(ProjektManagementDataStoreBL context, string name = "")
        {
            // The base name is the type's GetNewString when name is empty. GetNextFreeName
            // receives context.GetMacro as its lookup for names already in use.
            string nextFreeName = ProjektManagementDataStoreBL.GetNextFreeName(name.IsEmpty() ? MacroType.GetNewString() : name, context.GetMacro);
            // The description records the current user and the date in the current culture's short
            // format.
            var macro = context.CreateMacro(nextFreeName, "[Erzeugt von " + Globals.AppInfo.User.Name + " am " + DateTime.Now.ToShortDateString() + "]", Globals.AppInfo.User, Group);
            macro.Type = (int)MacroType;
            return macro;
        }

        private Macro CreateTextMacro(string name = "")
        {
            // The using block disposes the context that the property returns once the macro has
            // been saved.
            using (ProjektManagementDataStoreBL context = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                var macro = CreateDefaultMacro(context, name);
                context.AddToMacro(macro);
                context.SaveChanges();

                return macro;
            }
        }

        private Macro CreateStyleMacro(string name = "")
        {
            string style = GetMacroTextStyle();
            // An empty style means no macro is created and the caller gets null.
            if (string.IsNullOrEmpty(style)) return null;

            using (ProjektManagementDataStoreBL context = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                var macro = CreateDefaultMacro(context, name);
                macro.Text = style;
                context.AddToMacro(macro);
                context.SaveChanges();

                return macro;
            }
        }

        private void RefreshStyleMacro(Macro macro)
        {
            string style = GetMacroTextStyle();
            if (string.IsNullOrEmpty(style)) return;

            using (ProjektManagementDataStoreBL context = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                // The stored entity is loaded again by MacroID in this context so the change is
                // tracked and saved here; the passed macro supplies only its ID.
                var originalMacro = context.GetMacro(macro.MacroID);
                originalMacro.Text = style;
                context.SaveChanges();
            }
        }

        private string GetMacroTextStyle()
        {
            // Each map reader in this class sets CurrentMapAlias to null before it calls
            // CurrentMap().
            Globals.InfoDev.AppGis.CurrentMapAlias = null;
            int iCurrentMap = Globals.InfoDev.AppGis.CurrentMap().Id;

            string filename = System.IO.Path.Combine(Globals.InfoDev.TempPath, "MapStyle.xml");

            // The map id and the target path go in as string arguments. If the subroutine writes
            // no file, the empty result makes callers skip creating or updating.
            Globals.InfoDev.MapBasicApplication.CallMapBasicSubroutine("StoreMapStyle", iCurrentMap.ToString(), filename);
            if (!File.Exists(filename)) return string.Empty;
            
            // The file is read with code page 1252 and then deleted, so a stale file cannot be
            // picked up by the next call.
            string macroText = File.ReadAllText(filename, Encoding.GetEncoding(1252));
            File.Delete(filename);
            return macroText;
        }

        private Macro CreateNamedViewMacro(string name = "")
        {
            string namedView = GetMacroTextNamedView();
            if (string.IsNullOrEmpty(namedView)) return null;

            using (ProjektManagementDataStoreBL context = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                var macro = CreateDefaultMacro(context, name);
                macro.Text = namedView;
                context.AddToMacro(macro);
                context.SaveChanges();

                return macro;
            }
        }

        private void RefreshNamedViewMacro(Macro macro)
        {
            string namedView = GetMacroTextNamedView();
            if (string.IsNullOrEmpty(namedView)) return;

            using (ProjektManagementDataStoreBL context = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                var originalMacro = context.GetMacro(macro.MacroID);
                originalMacro.Text = namedView;
                context.SaveChanges();
            }
        }

        private string GetMacroTextNamedView()
        {
            Globals.InfoDev.AppGis.CurrentMapAlias = null;

            IGisApplication.IMapper iCurrentMap = Globals.InfoDev.AppGis.CurrentMap();

            // Numbers use en-US so the decimal separator is always a point; for example center
            // (7.5, 51.25) and zoom 10 give "Center (7.5,51.25) Zoom 10".
            return string.Concat(
                    "Set " + iCurrentMap.CoordSys + " ",
                    "Set Map Window FrontWindow() ",
                    "Center (" + iCurrentMap.Center.X.ToString(CultureInfo.GetCultureInfo("en-US")) + "," + iCurrentMap.Center.Y.ToString(CultureInfo.GetCultureInfo("en-US")) + ") ",
                    "Zoom " + iCurrentMap.Zoom.ToString(CultureInfo.GetCultureInfo("en-US")) + " ",
                    "Units \"" + iCurrentMap.DistanceUnitShortName + "\"");
        }

        private Macro CreateThemeMacro(string name = "")
        {
            Dictionary<string, string> mapThemes = GetMapThemes();
            // With no thematic layer no macro is created. With exactly one, Text is that entry's
            // value; with two or more, Text stays empty.
            if (mapThemes.Count == 0) return null;

            string macroText = string.Empty;

            if (mapThemes.Count == 1)
            {
                macroText = mapThemes.FirstOrDefault().Value;
            }

            using (ProjektManagementDataStoreBL context = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                var macro = CreateDefaultMacro(context, name);
                macro.Text = macroText;
                context.AddToMacro(macro);
                context.SaveChanges();

                return macro;
            }
        }

        private void RefreshThemeMacro(Macro macro)
        {
            Dictionary<string, string> mapThemes = GetMapThemes();
            // Same selection as in CreateThemeMacro: with no themes nothing is saved, otherwise
            // Text becomes the single entry's value or empty.
            if (mapThemes.Count == 0) return;

            string macroText = string.Empty;

            if (mapThemes.Count == 1)
            {
                macroText = mapThemes.FirstOrDefault().Value;
            }

            using (ProjektManagementDataStoreBL context = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                var originalMacro = context.GetMacro(macro.MacroID);
                originalMacro.Text = macroText;
                context.SaveChanges();
            }
        }

        private Dictionary<string, string> GetMapThemes()
        {
            Globals.InfoDev.AppGis.CurrentMapAlias = null;
            IGisApplication.IMapper iCurrentMap = Globals.InfoDev.AppGis.CurrentMap();

            var mapThemes = new Dictionary<string, string>();

            // Layers are visited by index from 0 to Count-1. Only thematic ones are kept, keyed by
            // Alias; Dictionary.Add throws if two thematic layers share an alias.
            for (int iLayer = 0; iLayer < iCurrentMap.Layers.Count; iLayer++)
            {
                IGisApplication.IMapper.ILayer iLayerInfo = iCurrentMap.Layer(iLayer);

                //Themen
                if (iLayerInfo.Typ == IGisApplication.IMapper.ILayer.LayerTyp.Thematic)
                {
                    string key = iLayerInfo.Alias;
                    string value = "";

                    mapThemes.Add(key, value);
                }
            }

            return mapThemes;
        }
    }
}
