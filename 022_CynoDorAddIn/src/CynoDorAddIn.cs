/*
 * Runs the MapInfo Pro add-in: Initialize builds the shared Globals singleton and the two
 * entry-point objects, and AddinLoaded then shows the login, loads the user, subscribes events,
 * resets the ribbon and may show the group switcher. HandleCommand routes each ribbon or MapBasic
 * command by name to a local method, an entry point or a MapBasic subroutine, logging any failure
 * and reporting it as false. Two dockable panes, the group switcher and the debug view, are
 * created on first request, docked once and then only activated, and their docking state is
 * written to the ini when they close or the add-in unloads. The public static methods are
 * functions MapBasic can call; most forward to entry points, and the pickers and the Kartei call
 * return -1 while no groups are loaded. Everything here reads Globals.Info or EntryPoints2, so
 * Initialize must run first.
 */
using static CynoDor.Contracts.Gis.IGisData;
using CynoDor.Project.ManagementData;
using CynoDor.Project2;
using CynoDor.Project2.ManagerRibbon;
using CynoDor.ProjectX;
using MapInfo.Types;
using MapInfo.Types.Data;
using System;
using System.Collections.Generic;
using System.AddIn.Pipeline;
using System.Globalization;
using System.IO;
using System.Windows;
using CynoDor.Gis.MapInfo64;
using CynoDor.Extensions;
using CynoDor.AddIn.ViewModels;
using CynoDor.AddIn.Views;
using CynoDor.RibbonSDK.ViewModel;
using static CynoDor.Gis.MapInfo64.Serializer.Control;
using CynoDor.Project.Management.Shared;
using static CynoDor.Project.Management.Shared.CynoDorIni;

namespace CynoDor.AddIn
{
    public class CynoDorAddIn : CynoDor.RibbonSDK.Addin
    {
        #region Properties
        /// <summary>
        /// Assigned in Initialize and used by HandleCommand, CloseAll, Unload and the static
        /// GetFilePath, so it is null until Initialize has run.
        /// </summary>
        public static Project2.EntryPoints EntryPoints2 { get; set; }
        /// <summary>
        /// Also assigned in Initialize; it handles the ShowMacroManager, AddMacro and ModifyMacros
        /// commands.
        /// </summary>
        public static ProjectX.EntryPoints EntryPointsX { get; set; }

        /// <summary>
        /// The base initialization runs first, before ThisApplication and RibbonFileName are read
        /// and passed on below.
        /// </summary>
        public override void Initialize(IMapInfoPro mapInfoApplication, string mbxname)
        {
            base.Initialize(mapInfoApplication, mbxname);

            // Creates Globals.Info, which the ini write on the next line and every later
            // Globals.Info access in this class need.
            Globals.Init(mapInfoApplication, ThisApplication);

            // Records the add-in's current directory in the ini on every start, so other
            // components reading "CynoDorDir" see the directory of the running build.
            Globals.Info.Ini.WriteString("Allgemein", "CynoDorDir", AppInfo.CurrentDirectory);

            // Only the Project2 entry points get the ribbon file name; the ProjectX ones get just
            // the two application objects.
            EntryPoints2 = new Project2.EntryPoints(mapInfoApplication, ThisApplication, RibbonFileName);
            EntryPointsX = new ProjectX.EntryPoints(mapInfoApplication, ThisApplication);
        }


        #endregion

        #region AddIn Overrides

        #region CynoDorAddIn Variables
        /// <summary>
        /// Null until ShowGroupSwitcher creates the view. It is set back to null when its pane
        /// closes or the add-in unloads, so the next show builds and docks a new view.
        /// </summary>
        private GroupSwitcherView _GroupSwitcher { get; set; }
        /// <summary>
        /// Follows the same life cycle as _GroupSwitcher, driven by ShowDebugTool.
        /// </summary>
        private DebugView _DebugView { get; set; }
        #endregion

        #region CynoDorAddIn Eventhandling
        public CynoDorAddIn()
        {
            // Turns off the base class's LogEvents flag when the add-in object is constructed,
            // before Initialize runs.
            LogEvents = false;
            
        }

        /// <summary>
        /// Unknown command names fall through to CallMapBasicSubroutine with the parameters
        /// unchanged. Any exception, such as a missing parameter index or non-numeric text given to
        /// Convert, is written to the protocol and gives false; every other path returns true.
        /// </summary>
        public override bool HandleCommand(IMapInfoControl control, string functionName, params string[] parameters)
        {
            try
            {
                switch (functionName)
                {
                    case "SaveAll":
                        SaveAll();
                        break;
                    case "CloseAll":
                    case "CloseGroupCollection":
                        CloseAll();
                        break;
                    case "ReloadGroupCollection":
                        EntryPoints2.ReloadGroupCollection();
                        break;
                    case "SaveGroupCollection":
                        SaveGroupCollection();
                        break;
                    case "ShowGroupSwitcher":
                        ShowGroupSwitcher();
                        break;
                    case "WindowManager":
                        // parameters[0] picks the layout; WindowManager acts only on 1 to 4, so
                        // any other number does nothing.
                        var windowmanager = new WindowManager(CynoDor.Gis.MapInfo64.MapInfoProAddInBase.MapInfoApplication);
                        windowmanager.SetWindows(Convert.ToInt32(parameters[0]));
                        break;
                    case "ShowGroupCollectionChooser":
                        EntryPoints2.ShowGroupCollectionChooser(ThisApplication);
                        break;
                    case "SaveDefaultTableStyle":
                        SaveDefaultTableStyle();
                        break;
                    case "RestoreDefaultTableStyle":
                        RestoreDefaultTableStyle();
                        break;
                    case "StartManagement":
                        EntryPoints2.StartManagement();
                        break;
                    case "StartAccessOverview":
                        EntryPoints2.StartAccessOverview();
                        break;
                    case "StartTeamViewer":
                        EntryPoints2.StartTeamViewer();
                        break;
                    case "ShowManagementInfo":
                        EntryPoints2.ShowManagementInfo();
                        break;
                    case "ShowContactSupport":
                        ShowDebugTool();
                        break;
                    case "ShowRelationpathWindow":
                        EntryPoints2.ShowRelationpathWindow();
                        break;
		            case "ShowMacroManager":
                        // The first parameter is the numeric value of the macro type. Non-numeric
                        // text throws, and the catch below turns that into false.
                        EntryPointsX.ShowMacroManager((MacroTypeEnum)Convert.ToInt32(parameters[0]));
                        break;
                    case "AddMacro":
                        // The second parameter is optional: for ["3"] this calls AddMacro with
                        // type 3 and an empty string.
                        EntryPointsX.AddMacro((MacroTypeEnum)Convert.ToInt32(parameters[0]),
                            parameters.Length > 1 ? parameters[1] : "");
                        break;
                    case "ModifyMacros":
                        EntryPointsX.ModifyMacros((MacroTypeEnum)Convert.ToInt32(parameters[0]),
                            parameters.Length > 1 ? parameters[1] : "");
                        break;
                    case "ExecuteMacro":
                        // The parameters are laid out as [0] macro type and [1] macro key (a Guid
                        // for the default branch). NativeSql also needs [2] to [7], so it needs
                        // eight entries.
                        var macroType = (MacroTypeEnum)Convert.ToInt16(parameters[0]);
                        switch (macroType)
                        {
                            case MacroTypeEnum.NativeSql:
                                CallMapBasicSubroutine("NativeSearch",
                                    new[] { parameters[2], parameters[3], parameters[4], parameters[5], parameters[6], parameters[7] });
                                break;
                            case MacroTypeEnum.Basic:
                                // Basic macros pass only the macro text, looked up by
                                // parameters[1], to the MapBasic subroutine.
                                CallMapBasicSubroutine("RunMacro", new[] { MapBasicEntryPoints.GetMacroText(parameters[1]) });
                                break;
                            case MacroTypeEnum.MultiSQL:
                                // MultiSQL passes parameters[2] first and then the macro text
                                // looked up by parameters[1].
                                CallMapBasicSubroutine("RunMultiSQL", new[] { parameters[2], MapBasicEntryPoints.GetMacroText(parameters[1]) });
                                break;
                            default:
                                // Every other macro type needs parameters[1] to parse as a Guid;
                                // otherwise Guid.Parse throws and the command returns false.
                                EntryPoints2.ExecuteMacro(macroType, Guid.Parse(parameters[1]));
                                break;
                        }
                        break;
                    default:
                        CallMapBasicSubroutine(functionName, parameters);
                        break;
                }

                return true;
            }
            catch (Exception exception)
            {
                Globals.Info.Protocol.Write(exception);
                return false;
            }
        }

        /// <summary>
        /// MapBasic's StoreMapStyle returns a path for the project window. When that path does not
        /// name an existing file, the collection is still saved, with an empty style path.
        /// </summary>
        private void SaveGroupCollection()
        {
            var mapStylePath =
                ThisApplication.EvaluateMapBasicFunction(
                    "StoreMapStyle",
                    new[] { Globals.Info.AppGis.ProjektWindowId }
                    );
            if (!File.Exists(mapStylePath)) mapStylePath = "";
            EntryPoints2.SaveGroupCollection(mapStylePath, ThisApplication);
        }
        /// <summary>
        /// Events are unsubscribed while the collection closes and subscribed again afterwards. The
        /// group list is emptied, and the switcher refreshes only its controls because no groups
        /// are passed.
        /// </summary>
        public void CloseAll()
        {
            UnSubscribeEvents(RegisterTypesEnum.All);
            EntryPoints2.CloseGroupCollection(ThisApplication);
            // After this, Groups.Count is 0, so the Kartei and picker functions below return -1
            // until groups are loaded again.
            Globals.AppInfo.Groups = new List<Project.ManagementData.Group>();
            RefreshGroupSwitcher();
            SubscribeEvents(RegisterTypesEnum.All);
            ResetRibbon(FrontWindowEnum.Map);
        }
        /// <summary>
        /// Saves the collection first, then commits every changed table; an error is logged and passed
        /// on, so one failing table stops the commits that follow and HandleCommand returns false.
        /// </summary>
        void SaveAll()
        {
            try
            {
                SaveGroupCollection();

                // Each catalog table is looked up in DataGis by its alias to get the wrapper that
                // knows whether it changed.
                foreach (MapInfo.Types.Data.ITable table in MapInfoApplication.Catalog.Tables)
                {
                    Contracts.Gis.IGisData.ITable currTable = Globals.Info.DataGis.Table(table.Alias);
                    // Only changed tables are committed, and a changed table whose type is neither
                    // Table nor Direct is skipped.
                    if (currTable.HasChanged)
                    {
                        switch (table.TableType)
                        {
                            case TableType.Table:
                                currTable.Commit();
                                break;
                            case TableType.Direct:
                                // Direct tables get an explicit commit with automatic commit off
                                // and object conversion on; plain tables use the default Commit.
                                currTable.Commit(false, Contracts.Gis.IGisData.ITable.CommitAutomatic.Off, Contracts.Gis.IGisData.ITable.ConvertObjects.On);
                                break;
                        }
                    }
                }
            }
            catch(Exception exception)
            {
                Globals.Info.Protocol.Write(exception);
                // The rethrow reaches HandleCommand, which writes the exception to the protocol a
                // second time and returns false.
                throw;
            }
        }

        /// <summary>
        /// Startup order: the group list is cleared, events are off during login and the user
        /// lookup, then the global ribbon is added, events come back on, the ribbon is reset and
        /// the switcher is shown.
        /// </summary>
        protected override void AddinLoaded()
        {
            // An empty list makes every Groups.Count check return -1 until groups are loaded.
            Globals.AppInfo.Groups = new List<Project.ManagementData.Group>();

            // Events are subscribed again further down, after the ribbon setup.
            UnSubscribeEvents(RegisterTypesEnum.All);

            MapBasicEntryPoints.AccelerateDeveloperKartei();

            // The user record is read after ShowLogin returns, keyed by Globals.AppInfo.UserName.
            EntryPoints2.ShowLogin();

            // The using block disposes the data store as soon as the user has been read.
            using (ProjektManagementDataStoreBL projDb = Globals.Info.ProjektManagementDataStoreBL)
            {
                Globals.AppInfo.User = projDb.GetUser(Globals.AppInfo.UserName);
            }

            var managerRibbonBl = new ManagerRibbonBl();
            managerRibbonBl.AddGlobal();

            SubscribeEvents(RegisterTypesEnum.All);

            ResetRibbon(FrontWindowEnum.Map);

            // This handler is detached again in Unload.
            PreWindowClosedEvent += CynoDorAddIn_PreWindowClosedEvent;

            //GroupSwitcher
            if (Globals.Info.Ini.GetBoolean("GroupSwitcher", "Visible", true))
                ShowGroupSwitcher();
            // The list was emptied at the top, so groups are handed to the switcher only if one of
            // the calls above filled it.
            if (Globals.AppInfo.Groups.Count > 0)
                RefreshGroupSwitcher(Globals.AppInfo.Groups);
        }

        /// <summary>
        /// The close handler is detached before UnloadUserControls closes the panes. The state
        /// saved there therefore keeps each pane's actual visibility instead of the false the
        /// handler writes.
        /// </summary>
        public override void Unload()
        {
            EntryPoints2.Unload();
            PreWindowClosedEvent -= CynoDorAddIn_PreWindowClosedEvent;
            UnloadUserControls();
            base.Unload();
        }

        /// <summary>
        /// Each open pane saves its docking state with its current visibility and is then closed. A
        /// field is cleared only when its view model has a WindowInfo. Errors are logged and not
        /// rethrown, so base.Unload still runs.
        /// </summary>
        void UnloadUserControls()
        {
            try
            {
                if (_DebugView != null)
                {
                    if (_DebugView.DataContext is DebugViewModel debugViewModel)
                    {
                        var windowInfo = debugViewModel.WindowInfo;
                        if (windowInfo != null)
                        {
                            SaveWindowState(windowInfo, windowInfo.Visible);

                            windowInfo.Close(false);
                            _DebugView = null;
                        }
                    }
                }

                if (_GroupSwitcher != null)
                {
                    if (_GroupSwitcher.DataContext is GroupSwitcherViewModel groupSwitcherViewModel)
                    {
                        var windowInfo = groupSwitcherViewModel.WindowInfo;
                        if (windowInfo != null)
                        {
                            // Only the group switcher refreshes its tabbed-docking properties
                            // before its state is read and saved.
                            groupSwitcherViewModel.UpdatePropertiesForTabbedDocking();
                            SaveWindowState(windowInfo, windowInfo.Visible);

                            windowInfo.Close(false);
                            _GroupSwitcher = null;
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                Globals.Info.Protocol.Write(exception);
            }
        }

        /// <summary>
        /// is called if the window is docked and the PreWindowClosedEvent is fireing.
        /// The DockingProperties differ when the window is closed or the AddIn unloaded.
        /// </summary>
        /// <param name="windowInfo"></param>
        void SaveWindowState(IWindowInfo windowInfo, bool windowVisible)
        {
            // Everything is written under an ini section named after the window. Sizes use the
            // invariant culture, so a width of 250.5 is stored as "250.5" and not "250,5" under a
            // German locale.
            var dockingProperties = new WindowsDockingProperties(windowInfo, MapInfoApplication);

            Globals.Info.Ini.WriteBoolean(windowInfo.Name, "Visible", windowVisible);
            Globals.Info.Ini.WriteString(windowInfo.Name, "SideInDockedMode", dockingProperties.SideInDockedMode);
            Globals.Info.Ini.WriteString(windowInfo.Name, "SideInFloatMode", dockingProperties.SideInFloatMode);
            Globals.Info.Ini.WriteString(windowInfo.Name, "TargetNameInDockedMode", dockingProperties.TargetNameInDockedMode);
            Globals.Info.Ini.WriteString(windowInfo.Name, "TargetNameInFloatMode", dockingProperties.TargetNameInFloatMode);
            Globals.Info.Ini.WriteString(windowInfo.Name, "State", dockingProperties.State);

            Globals.Info.Ini.WriteString(windowInfo.Name, "DesiredHeightInDockedMode", dockingProperties.DesiredHeightInDockedMode.ToString(CultureInfo.InvariantCulture));
            Globals.Info.Ini.WriteString(windowInfo.Name, "DesiredWidthInDockedMode", dockingProperties.DesiredWidthInDockedMode.ToString(CultureInfo.InvariantCulture));
            Globals.Info.Ini.WriteString(windowInfo.Name, "FloatWindowHeight", dockingProperties.FloatWindowHeight.ToString(CultureInfo.InvariantCulture));
            Globals.Info.Ini.WriteString(windowInfo.Name, "FloatWindowWidth", dockingProperties.FloatWindowWidth.ToString(CultureInfo.InvariantCulture));

        }

        /// <summary>
        /// triggered when a user control is closed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void CynoDorAddIn_PreWindowClosedEvent(object sender, IWindowInfo e)
        {
            try
            {
                // This runs for every docked window that closes, not just these two panes, and
                // always stores Visible as false. A closed group switcher is therefore not shown
                // again by AddinLoaded on the next start.
                SaveWindowState(e, false);

                // These names match the Name set on the insulators when docking. Clearing the
                // field makes the next show create and dock a fresh view.
                if (e.Name.IsEqual(nameof(DebugView), true)) _DebugView = null;
                else if (e.Name.IsEqual("GroupSwitcher", true)) _GroupSwitcher = null;
            }
            catch (Exception exception)
            {
                // When the window has no name, the message ends after "Error for window ".
                Globals.Info.Protocol.Write(new Exception("Error for window " + e.Name?.Highlight(), exception));
            }
        }

        /// <summary>
        /// The view is created once and docked only on that first call; later calls just activate
        /// the existing pane. If the DataContext is not a GroupSwitcherViewModel, the method
        /// returns without docking and keeps the field.
        /// </summary>
        void ShowGroupSwitcher()
        {
            var firstTime = false;
            if (_GroupSwitcher == null)
            {
                _GroupSwitcher = new GroupSwitcherView(MapInfoApplication, this);
                firstTime = true;
            }

            if (!(_GroupSwitcher.DataContext is GroupSwitcherViewModel groupSwitcherViewModel)) return;

            if (firstTime)
            {
                // The name "GroupSwitcher" must match the name checked in the close handler and
                // the ini section AddinLoaded reads for visibility.
                var handleContractInsulator =
                    new NativeHandleContractInsulator(FrameworkElementAdapters.ViewToContractAdapter(_GroupSwitcher))
                    { Name = "GroupSwitcher" };

                // GroupSwitcherPane wird erzeugt 
                // AddinView => GroupSwitcher
                // https://stackoverflow.com/a/44389261
                groupSwitcherViewModel.WindowInfo = MapInfoApplication.DockingManager.DockUserControl(
                    handleContractInsulator,
                    _GroupSwitcher.DisplayName,
                    groupSwitcherViewModel.Properties);
            }

            // The pane is activated whether it was just docked or already existed.
            MapInfoApplication.DockingManager.ActiveWindow = groupSwitcherViewModel.WindowInfo;
        }
        /// <summary>
        /// Does nothing while no switcher exists. Controls are always refreshed, but groups only
        /// when a list is passed, which CloseAll does not do.
        /// </summary>
        void RefreshGroupSwitcher(List<Project.ManagementData.Group> groups = null)
        {
            if (_GroupSwitcher == null) return;
            _GroupSwitcher.ViewModel.RefreshControls();
            if (groups.IsNotNull()) _GroupSwitcher.ViewModel.RefreshGroups(groups);
        }

        #endregion

        #endregion

        #region MapBasic Functions

        /// <summary>
        /// Unlike SaveGroupCollection, a missing style file ends the method here without saving.
        /// Failures are logged and swallowed, so HandleCommand still returns true.
        /// </summary>
        void SaveDefaultTableStyle()
        {
            try
            {
                var mapStylePath =
                    ThisApplication.EvaluateMapBasicFunction(
                        "StoreMapStyle",
                        new[] { Globals.Info.AppGis.ProjektWindowId });
                if (!File.Exists(mapStylePath)) return;
                var managementBl = new ManagementBL(Globals.AppInfo.Groups);
                managementBl.SaveDefaultTableStyle(mapStylePath);
            }
            catch (Exception exception)
            {
                Globals.Info.Protocol.Write(exception);
            }
        }

        /// <summary>
        /// Errors are caught and logged here, so the RestoreDefaultTableStyle command reports true
        /// even when restoring fails.
        /// </summary>
        void RestoreDefaultTableStyle()
        {
            try
            {
                var managementBl = new ManagementBL(Globals.AppInfo.Groups);
                managementBl.RestoreDefaultTableStyle();
            }
            catch (Exception exception)
            {
                Globals.Info.Protocol.Write(exception);
            }
        }

        /// <summary>
        /// Returns -1 while no groups are loaded; otherwise it returns whatever MapBasicEntryPoints
        /// gives for the same arguments.
        /// </summary>
        public static int ShowDeveloperKartei(
            string appName, string configFile, string groupId, bool vollLizenz, bool showErrors)
        {
            return Globals.AppInfo.Groups.Count == 0
                ? -1
                : MapBasicEntryPoints.ShowDeveloperKartei(appName, configFile, groupId, vollLizenz, showErrors);
        }

        #region MultiEditor

        public static int ShowMultiEditorKarteiPicker()
        {
            return Globals.AppInfo.Groups.Count == 0 ? -1 : MapBasicEntryPoints.ShowMultiEditorKarteiPicker();
        }

        /// <summary>
        /// Follows the same -1 rule as the Kartei picker; the coordinates, radius and window id are
        /// passed on unchanged.
        /// </summary>
        public static int ShowMultiEditorGisPicker(double rechtswert, double hochwert, double radius, int windowId)
        {
            return Globals.AppInfo.Groups.Count == 0
                ? -1
                : MapBasicEntryPoints.ShowMultiEditorGisPicker(rechtswert, hochwert, radius, windowId);
        }
        #endregion

        #region Datenbank
        /// <summary>
        /// The database functions forward straight to Developer2.EntryPoints with no group check,
        /// unlike the pickers above.
        /// </summary>
        public static bool DoSql(
            string sqlCommand, string destTableName, bool noSelect, bool doLink, bool hide)
        {
            return Developer2.EntryPoints.DoSql(
                sqlCommand, destTableName, noSelect, doLink, hide);
        }


        public static bool OpenOrRefreshTableInMi(
            string tableName, string destTableName, string sqlCmd, string destTablePath)
        {
            return Developer2.EntryPoints.OpenOrRefreshTableInMi(tableName, destTableName, sqlCmd, destTablePath);
        }

        public static bool ExecuteSQL(string sqlCommand, string tableName)
        {
            return Developer2.EntryPoints.ExecuteSQL(sqlCommand, tableName);
        }

        public static string ExecuteSQLScalar(string sqlCommand, string tableName)
        {
            return Developer2.EntryPoints.ExecuteSQLScalar(sqlCommand, tableName);
        }


        /// <summary>
        /// Forwards the table or group id to MapBasicEntryPoints and returns its result.
        /// </summary>
        public static bool CommitTableOrGroup(string tableId)
        {
            return MapBasicEntryPoints.CommitTableOrGroup(tableId);
        }

        public static void AddAccessLog(string text, string category, string tableId)
        {
            MapBasicEntryPoints.AddAccessLog(text, category, tableId);
        }

        #endregion
        #region Notify

        /// <summary>
        /// Relies on EntryPoints2, so it works only after Initialize has run.
        /// </summary>
        public static string GetFilePath(string name)
        {
            return EntryPoints2.GetFilePath(name);
        }
        #endregion
        #endregion
        #region Tool Methods
        public static void CloseTempTables()
        {
            MapBasicEntryPoints.CloseTempTables();
        }

        #region AddIn #2
        #region DeveloperTool
        /// <summary>
        /// Reached through the "ShowContactSupport" command. It follows the same create-once,
        /// dock-once, then activate pattern as ShowGroupSwitcher.
        /// </summary>
        void ShowDebugTool()
        {
            var firstTime = false;
            if (_DebugView == null)
            {
                _DebugView = new DebugView(CynoDor.Gis.MapInfo64.MapInfoProAddInBase.MapInfoApplication);
                firstTime = true;
            }

            if (!(_DebugView.DataContext is DebugViewModel debugViewModel)) return;

            if (firstTime)
            {
                // nameof(DebugView) gives "DebugView", the name the close handler compares against
                // to clear _DebugView.
                var handleContractInsulator =
                    new NativeHandleContractInsulator(FrameworkElementAdapters.ViewToContractAdapter(_DebugView))
                    { Name = nameof(DebugView) };

                debugViewModel.WindowInfo = MapInfoApplication.DockingManager.DockUserControl(
                    handleContractInsulator,
                    _DebugView.DisplayName,
                    debugViewModel.Properties);
            }

            MapInfoApplication.DockingManager.ActiveWindow = debugViewModel.WindowInfo;
        }

		#endregion

		#region MapBasic MessageBox
        /// <summary>
        /// The early return happens only when Debug exists with type None. If Globals.Info or Debug
        /// is null, the comparison is false and the message is still routed by category.
        /// </summary>
        public static void AddDebugMessage(string msg, string category)
        {
            if (Globals.Info?.Debug?.DebugType == DebugTypeEnum.None) return;
            // Categories are matched in lower case, so "Print" and "PRINT" behave alike, and a
            // null category goes to the default branch.
            switch (category?.ToLower())
            {
                // JavaScript categories are dropped without any output.
                case "javascript":
                case "jscript":
                    break;
                case "print":
                    // "print" shows the same information box, titled with the add-in name, as the
                    // message categories below.
                    MessageBox.Show(msg, AddinName(), MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    break;
                case "inform":
                case "note":
                case "message":
                case "messagebox":
                    MessageBox.Show(msg, AddinName(), MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    break;
                default:
                    // Any other category, null included, is written to the debug output only when
                    // Debug exists.
                    if (Globals.Info?.Debug != null) Globals.Info.Debug.Write(msg, category);
                    break;
            }
        }
		#endregion
        #endregion
        #endregion
    }
}
