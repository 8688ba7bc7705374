/*
 * Keeps a cached picture of the MapInfo session: the front window's type and id, the layer names
 * of the front map, the editable layer per mapper window, the selection's base table and the list
 * of open tables. Each event handler updates its part of this state and then calls
 * PrintRequirements. SetCommandDefaults rebuilds all of it from the live application and runs
 * after a workspace is opened or all tables are closed. FillFrontMapperTables is shared by the
 * front-window handler and SetCommandDefaults, and it needs FrontWindowType to be assigned before
 * it is called.
 */
namespace CynoDor.Gis.MapInfo64
{
    using MapInfo.Types;
    using MapInfo.Types.Data;
    using System.Collections.Generic;
    using System.Linq;
    using CynoDor.Serializer;

    using CynoDor.Interfaces.Data;
    using System;
    using CynoDor.Interfaces.iTable;

    public partial class RibbonBuilder
    {
        /// <summary>
        /// Az előtérben lévő ablakhoz tartozó táblákat adja vissza.
        /// </summary>
        /// <returns>A táblák listája.</returns>
        private List<TableInfo> GetFrontwindowTables()
        {
            // A null id and an id of 0 both mean there is no front window; an empty list is
            // returned rather than null so callers can iterate without checks.
            if (this.FrontWindowId.GetValueOrDefault() == 0)
            {
                return new List<TableInfo>();
            }

            var tables = new List<TableInfo>();

            // Only mapper and browser windows contribute tables; any other window type falls
            // through and yields the empty list.
            switch (this.FrontWindowType)
            {
                case WindowType.Mapper:
                    // A mapper can hold several layers, so every table of the map is added.
                    tables.AddRange(this.Gis.Map(this.FrontWindowId.GetValueOrDefault()).Tables);
                    break;
                case WindowType.Browser:
                    // The WindowInfo expression is evaluated for the front window id, and the
                    // string it returns is used as the alias to look up the browser's single
                    // table.
                    var alias = this.Gis.Eval(string.Format("WindowInfo({0}, {1})", this.FrontWindowId.GetValueOrDefault(), 10), null);
                    tables.Add(this.Gis.Table(alias));
                    break;
            }

            return tables;
        }

        /// <summary>
        /// Event fogadó metódus. Nyitott táblák esetében.
        /// </summary>
        /// <param name="sender">Objektum.</param>
        /// <param name="e">Paraméterek.</param>
        public void MapInfoEvent_TableOpened(object sender, TableEventArgs e)
        {
            // The alias check keeps repeated open events for the same alias from adding a second
            // entry.
            if (!this.TableOpen.Any(f => f.Alias == e.TableAlias))
            {
                // FirstOrDefault can yield null if the catalog does not yet list the alias; then
                // nothing is added.
                var openedTable = MapInfoApplication.Catalog.Tables.FirstOrDefault(f => f.Alias == e.TableAlias);
                if (openedTable != null)
                {
                    this.TableOpen.Add(openedTable);
                }
            }

            this.PrintRequirements();
        }

        /// <summary>
        /// Event fogadó metódus. Bezáródott táblák esetében.
        /// </summary>
        /// <param name="sender">Objektum.</param>
        /// <param name="e">Paraméterek.</param>
        public void MapInfoEvent_TableClosed(object sender, TableEventArgs e)
        {
            if (e != null)
            {
                // If the closed table was the editable layer, the reference is cleared so it no
                // longer names a closed table.
                if (this.EditableLayer.IsEqual(e.TableAlias, true))
                {
                    this.EditableLayer = null;
                }

                // The front map's list holds names read from layerinfo, so the closed alias is
                // matched against those strings.
                if (this.TableOpenInFrontMapper.Contains(e.TableAlias))
                {
                    this.TableOpenInFrontMapper.Remove(e.TableAlias);
                }

                // The open-table list holds table objects, so the entry is found by its alias
                // before removal.
                var table = this.TableOpen.FirstOrDefault(f => f.Alias == e.TableAlias);
                if (table != null)
                {
                    this.TableOpen.Remove(table);
                }
            }

            this.PrintRequirements();
        }

        /// <summary>
        /// Event fogadó metódus. Munkaterületek nyitása esetében.
        /// </summary>
        /// <param name="sender">Objektum.</param>
        /// <param name="e">Paraméterek.</param>
        public void MapInfoEvent_WorkspacesOpened(object sender, WorkSpaceEventArgs e)
        {
            // Workspace events with an empty path or a path not on disk are ignored; otherwise all
            // cached state is rebuilt.
            if (string.IsNullOrEmpty(e.Path) || !System.IO.File.Exists(e.Path)) return;

            this.SetCommandDefaults();
        }

        public void MapInfoEvent_CloseAllExecuted(object sender, EventArgs e)
        {
            // After close-all the catalog holds only what remains, so rebuilding from it drops the
            // closed tables.
            this.SetCommandDefaults();
        }

        /// <summary>
        /// Event fogadó metódus. Azon alap tábla változása esetén, amely el van látva alias-al.
        /// </summary>
        /// <param name="sender">Objektum.</param>
        /// <param name="e">Paraméterek.</param>
        public void MapInfoEvent_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // With null args the comparison is false, so the field becomes null; a selection of 3
            // rows stores BaseTable, and 0 rows clears it.
            this.SelectionBaseTable = e?.RowCount > 0 ? e.BaseTable : null;

            this.PrintRequirements();
        }

        public void MapInfoEvent_LayerUpdated(object sender, LayerEventArgs e)
        {
            if (e.IsGroupLayer) return;

            if (e != null)
            {
                // Only property changes are handled; other layer events change nothing and skip
                // PrintRequirements.
                if (e.EventType == LayerEventTypes.PropertyChange)
                {
                    var windowId = e.WindowInfo.WindowId;

                    // A "T" result of the query with attribute 2 is treated as the editable case,
                    // and the layer name is then read with attribute 1.
                    if (this.MapInfoApplication.EvalMapBasicCommand($"layerinfo({windowId},{e.LayerNumber},2)") == "T")
                    {
                        var editableLayer = this.MapInfoApplication.EvalMapBasicCommand($"layerinfo({windowId},{e.LayerNumber},1)");

                        // The dictionary keeps one editable layer name per mapper window id,
                        // overwritten on each change.
                        if (this.EditableLayerInMapper.ContainsKey(windowId))
                        {
                            this.EditableLayerInMapper[windowId] = editableLayer;
                        }
                        else
                        {
                            this.EditableLayerInMapper.Add(windowId, editableLayer);
                        }

                        this.EditableLayer = editableLayer;
                    }
                    else
                    {
                        // Dictionary.Remove returns false without throwing when the window id is
                        // absent.
                        this.EditableLayerInMapper.Remove(windowId);
                        this.EditableLayer = null;
                    }

                    this.PrintRequirements();
                }
            }
        }

        public void MapInfoEvent_FrontWindowChanged(object sender, IWindowInfo e)
        {
            if (e != null)
            {
                // The type must be set first, because FillFrontMapperTables checks FrontWindowType
                // before scanning.
                this.FrontWindowType = e.WindowType;
                this.FrontWindowId = e.WindowId;

                this.FillFrontMapperTables(e);
            }
            else
            {
                this.FrontWindowType = null;
                this.FrontWindowId = null;

                // With no front window the front map's name list is emptied; the editable layer is
                // left as it was.
                this.TableOpenInFrontMapper.Clear();
            }

            this.PrintRequirements();
        }

        private void PrintRequirements()
        {
        }

        /// <summary>
        /// Előtérben lévő mapper esetében előáálítja a typeinfo-ból kiolvasható információkat.
        /// </summary>
        /// <param name="e">MADP window info objektum.</param>
        private void FillFrontMapperTables(IWindowInfo e)
        {
            // Embedded or reparented windows are not scanned, and the editable layer state is
            // cleared.
            if (e == null || e.IsEmbedded || e.IsReparented)
            {
                this.EditableLayerInMapper.Clear();
                this.EditableLayer = null;

                return;
            }

            if (this.FrontWindowType != WindowType.Mapper)
            {
                this.EditableLayerInMapper.Clear();
                this.EditableLayer = null;

                return;
            }

            // Reset before the scan so it stays null when no layer reports "T".
            this.EditableLayer = null;

            var windowId = e.WindowId;

            var value = this.MapInfoApplication.EvalMapBasicCommand($"mapperinfo({windowId},9)");

            // If the layer count does not parse as a short, the method returns, leaving the
            // previous name list and a null editable layer.
            if (!Int16.TryParse(value, out short numOfLayers))
            {
                return;
            }

            this.TableOpenInFrontMapper.Clear();
            // Layers are numbered from 1 to the count inclusive: a count of 3 queries layers 1, 2
            // and 3, and a count of 0 leaves the list empty.
            for (int i = 1; i <= numOfLayers; i++)
            {
                value = this.MapInfoApplication.EvalMapBasicCommand($"layerinfo({windowId},{i},1)");
                // The list is cleared before the scan, so it holds only the names of this map.
                this.TableOpenInFrontMapper.Add(value);

                if (this.MapInfoApplication.EvalMapBasicCommand($"layerinfo({windowId},{i},2)") == "T")
                {
                    if (this.EditableLayerInMapper.ContainsKey(windowId))
                    {
                        this.EditableLayerInMapper[windowId] = value;
                    }
                    else
                    {
                        this.EditableLayerInMapper.Add(windowId, value);
                    }

                    // When several layers report "T", the last one scanned becomes the editable
                    // layer.
                    this.EditableLayer = value;
                }
            }
        }

        /// <summary>
        /// Kiindulási állapotot szedi össze.
        /// </summary>
        private void PrepareCommandDefaults()
        {
            // The alias is stored only when the selection is not empty and has a base table;
            // otherwise the field keeps its value.
            if (this.MapInfoApplication.Catalog.SelectionCount() > 0)
            {
                ITable selectionTable = this.MapInfoApplication.Catalog.SelectionBaseTable();

                if (selectionTable != null)
                {
                    this.SelectionBaseTable = selectionTable.Alias;
                }
            }

            this.PrintRequirements();
        }

        public void SetCommandDefaults()
        {
            // Only the type is reset; if there is no front document window, FrontWindowId keeps
            // its previous value.
            this.FrontWindowType = null;

            IWindowInfo windowInfo = this.MapInfoApplication.DockingManager.FrontDocumentWindow;
            if (windowInfo != null)
            {
                this.FrontWindowType = windowInfo.WindowType;
                this.FrontWindowId = windowInfo.WindowId;

                this.FillFrontMapperTables(windowInfo);
            }

            // Cleared first so it ends as null when nothing is selected or no base table is
            // returned.
            this.SelectionBaseTable = null;

            if (this.MapInfoApplication.Catalog.SelectionCount() > 0)
            {
                ITable selectionTable = this.MapInfoApplication.Catalog.SelectionBaseTable();

                if (selectionTable != null)
                {
                    this.SelectionBaseTable = selectionTable.Alias;
                }
            }

            // The event-tracked list is replaced wholesale by the catalog's current tables.
            this.TableOpen.Clear();

            if (this.MapInfoApplication.Catalog.Tables.Count > 0)
            {
                this.TableOpen.AddRange(this.MapInfoApplication.Catalog.Tables);
            }

            this.PrintRequirements();
        }

        /// <summary>
        /// Carries a control info object and a function name, both set by the constructor and
        /// settable afterwards.
        /// </summary>
        public class CommandEventArgs : EventArgs
        {
            public CmdControlInfo ControlInfo { get; set; }
            public string FunctionName { get; set; }

            public CommandEventArgs(CmdControlInfo controlInfo, string funcName)
            {
                this.ControlInfo = controlInfo;
                this.FunctionName = funcName;
            }
        }
    }
}
