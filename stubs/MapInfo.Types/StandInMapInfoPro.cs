// Stand-in for MapInfo Pro itself (the host of the add-ins): a plain host that records what an add-in asks of it
// (MapBasic statements, evaluations, subroutine calls, ribbon tabs/groups/controls, docking, notifications) in Log.
// It runs no MapBasic: Eval and EvaluateMapBasicFunction answer from values the caller set, else they fail as
// MapInfo Pro does on an expression it cannot evaluate.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using MapInfo.Commands;
using MapInfo.Events;
using MapInfo.Types.Data;

namespace MapInfo.Types
{
    public class StandInMapInfoPro : IMapInfoPro, IMapInfoEventSource
    {
        private readonly List<StandInMapBasicApplication> _applications = new List<StandInMapBasicApplication>();
        private int _nextToolId;

        public StandInMapInfoPro()
        {
            Ribbon = new StandInRibbon(this);
            BackStage = new StandInBackStage(this);
            ContextMenus = new StandInContextMenus(this);
            DockingManager = new StandInDockingManager(this);
            BackgroundTasks = new StandInBackgroundTasks(this);
            MapInfo.Engine.Session.Current.Host = this;
        }

        /// <summary>What the add-in asked of the host, in order.</summary>
        public List<string> Log { get; } = new List<string>();

        /// <summary>Answers for EvalMapBasicCommand, by expression (set by the caller).</summary>
        public Dictionary<string, string> EvalValues { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public StandInEvents Events { get; } = new StandInEvents();
        IMapInfoEvents IMapInfoEventSource.Events => Events;

        public StandInWindows Windows { get; } = new StandInWindows();
        IWindows IMapInfoPro.Windows => Windows;

        public StandInCatalog Catalog { get; } = new StandInCatalog();
        ICatalog IMapInfoPro.Catalog => Catalog;

        public IMapInfoRibbon Ribbon { get; }
        public IBackStage BackStage { get; }
        public IContextMenus ContextMenus { get; }
        public IDockingManager DockingManager { get; }
        public IntPtr MainHwnd => IntPtr.Zero;

        /// <summary>The background tasks add-ins queued. Like the rest of this host it records the request and runs nothing: it keeps the tasks.</summary>
        public StandInBackgroundTasks BackgroundTasks { get; }
        IBackgroundTasks IMapInfoPro.BackgroundTasks => BackgroundTasks;
        public IEnumerable<IMapBasicApplication> MapBasicApplications => _applications;

        internal void Record(string entry)
        {
            Log.Add(entry);
        }

        public void RunMapBasicCommand(string command, bool interactive = false)
        {
            Record("Do: " + command);
        }

        public string EvalMapBasicCommand(string command)
        {
            Record("Eval: " + command);
            if (EvalValues.TryGetValue(command, out var value)) return value;
            throw new MapBasicException("No value set for expression: " + command);
        }

        /// <summary>The running MapBasic application of that .mbx, null when it does not run.</summary>
        public IMapBasicApplication GetMapBasicApplication(string mbxName)
        {
            return _applications.FirstOrDefault(a => string.Equals(a.MbxFileName, mbxName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Starts an .mbx in the host (as Run Application does), so an add-in can find its MapBasic application.</summary>
        public StandInMapBasicApplication RunMapBasicApplication(string mbxFileName)
        {
            var app = new StandInMapBasicApplication(this, mbxFileName);
            _applications.Add(app);
            return app;
        }

        public void ShowNotification(NotificationObject notification)
        {
            Record($"Notification: {notification.Title}: {notification.Message}");
        }

        public void SetCurrentCustomTool(int toolId) => Record("SetCurrentCustomTool " + toolId);

        public int RegisterCustomTool(string callingHandler, int drawMode, string cursor)
        {
            Record($"RegisterCustomTool {callingHandler} drawMode {drawMode} cursor {cursor}");
            return ++_nextToolId;
        }

        public void UnRegisterCustomTool(int toolId) => Record("UnRegisterCustomTool " + toolId);

        public void OpenHelp(int helpId) => Record("OpenHelp " + helpId);

        public void LogEvent(string mbxName, string eventType, Dictionary<string, string> eventDetails = null) => Record($"LogEvent {mbxName} {eventType}");

        public IDictionary<WindowType, IDictionary<char, MappedKeyCommand>> WindowKeyShortcuts { get; } = new Dictionary<WindowType, IDictionary<char, MappedKeyCommand>>();

        // No account is signed in to the stand-in host: the account id is null.
        public string GetPbId(IntPtr ownerWindow)
        {
            Record("GetPbId");
            return null;
        }
    }

    public class StandInMapBasicApplication : IMapBasicApplication
    {
        private readonly StandInMapInfoPro _host;
        private readonly Dictionary<string, StandInGlobalVariable> _globals = new Dictionary<string, StandInGlobalVariable>(StringComparer.OrdinalIgnoreCase);

        public StandInMapBasicApplication(StandInMapInfoPro host, string mbxFileName)
        {
            _host = host;
            MbxFileName = mbxFileName;
        }

        public string Name => System.IO.Path.GetFileName(MbxFileName);
        public string MbxFileName { get; }
        public string MbxPath => MbxFileName;
        public bool IsActive { get; set; } = true;

        /// <summary>Answers for EvaluateMapBasicFunction, by function name (set by the caller).</summary>
        public Dictionary<string, string> FunctionValues { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public IMapBasicGlobalVariable GetGlobalVariable(string name)
        {
            if (!_globals.TryGetValue(name, out var variable))
                _globals[name] = variable = new StandInGlobalVariable(_host, Name, name);
            return variable;
        }

        public string EvaluateMapBasicFunction(string functionName, params string[] parameters)
        {
            _host.Record($"EvaluateMapBasicFunction {Name}: {functionName}({string.Join(", ", parameters ?? new string[0])})");
            if (FunctionValues.TryGetValue(functionName, out var value)) return value;
            throw new MapBasicException($"No value set for function {functionName} of {Name}");
        }

        public void CallMapBasicSubroutine(string subroutineName, params string[] parameters)
        {
            _host.Record($"CallMapBasicSubroutine {Name}: {subroutineName}({string.Join(", ", parameters ?? new string[0])})");
        }
    }

    public class StandInGlobalVariable : IMapBasicGlobalVariable
    {
        private readonly StandInMapInfoPro _host;
        private readonly string _application;
        private string _value;

        public StandInGlobalVariable(StandInMapInfoPro host, string application, string name)
        {
            _host = host;
            _application = application;
            Name = name;
        }

        public string Name { get; }

        public string Value
        {
            get => _value;
            set
            {
                _value = value;
                _host.Record($"Global {_application}: {Name} = {value}");
            }
        }
    }

    /// <summary>The host's events; Raise lets a caller fire them as MapInfo Pro would.</summary>
    public class StandInEvents : IMapInfoEvents
    {
        public event EventHandler<MapInfoProExitingEventArgs> MapInfoProExiting;
        public event EventHandler<WorkSpaceEventArgs> WorkspacesOpened;
        public event EventHandler<TableEventArgs> TableOpened;
        public event EventHandler<TableEventArgs> TableClosed;
        public event EventHandler<SelectionChangedEventArgs> SelectionChanged;
        public event EventHandler<LayerEventArgs> LayerUpdated;
        public event EventHandler<IWindowInfo> FrontWindowChanged;
        public event EventHandler CloseAllExecuted;
        public event EventHandler<ProgramsChangedEventArgs> ProgramsChanged;
        public event EventHandler<IWindowInfo> PreviewWindowClosing;
        public event EventHandler<IWindowInfo> WindowCreated;
        public event EventHandler<IMapInfoControl> HelpExecuted;

        public void RaiseProgramsChanged() => ProgramsChanged?.Invoke(this, new ProgramsChangedEventArgs());
        public void RaiseMapInfoProExiting() => MapInfoProExiting?.Invoke(this, new MapInfoProExitingEventArgs());
        public void RaiseTableOpened(string alias) => TableOpened?.Invoke(this, new TableEventArgs { TableAlias = alias });
        public void RaiseWindowCreated(IWindowInfo window) => WindowCreated?.Invoke(this, window);
        public void RaisePreviewWindowClosing(IWindowInfo window) => PreviewWindowClosing?.Invoke(this, window);
    }

    public class StandInRibbon : IMapInfoRibbon
    {
        public StandInRibbon(StandInMapInfoPro host)
        {
            Tabs = new StandInCollection<IRibbonTab>(host, "Ribbon", (n, c) => new StandInControl(host, n, c, ControlType.RibbonTab));
        }

        public IRibbonTabCollection Tabs { get; }
        public IEnumerable<IContextualTabGroup> ContextualTabGroups { get; } = new List<IContextualTabGroup>();
    }

    /// <summary>A collection of tabs, groups or controls; adding and removing is recorded on the host.</summary>
    public class StandInCollection<T> : IRibbonTabCollection, IRibbonControlGroupCollection, IMapInfoControlCollection, IMapInfoGalleryGroupCollection
        where T : class
    {
        private readonly StandInMapInfoPro _host;
        private readonly string _owner;
        private readonly Func<string, string, StandInControl> _create;

        public StandInCollection(StandInMapInfoPro host, string owner, Func<string, string, StandInControl> create)
        {
            _host = host;
            _owner = owner;
            _create = create;
        }

        public List<StandInControl> Items { get; } = new List<StandInControl>();
        public int Count => Items.Count;

        private StandInControl Insert(int index, string name, string caption, ControlType? controlType)
        {
            var item = _create(name, caption);
            if (controlType.HasValue) item.ControlType = controlType.Value;
            Items.Insert(Math.Max(0, Math.Min(index, Items.Count)), item);
            _host.Record($"Add {item.ControlType} {_owner}/{name} \"{caption}\"");
            return item;
        }

        private bool Remove(object item)
        {
            var control = item as StandInControl;
            if (control == null || !Items.Remove(control)) return false;
            _host.Record($"Remove {control.ControlType} {_owner}/{control.Name}");
            return true;
        }

        private StandInControl ByName(string name) => Items.FirstOrDefault(i => i.Name == name);

        IRibbonTab IRibbonTabCollection.this[int index] => Items[index];
        IRibbonTab IRibbonTabCollection.this[string name] => ByName(name);
        IRibbonTab IRibbonTabCollection.Add(string name, string caption) => Insert(Items.Count, name, caption, null);
        IRibbonTab IRibbonTabCollection.Insert(int index, string name, string caption) => Insert(index, name, caption, null);
        bool IRibbonTabCollection.Remove(IRibbonTab tab) => Remove(tab);
        IEnumerator<IRibbonTab> IEnumerable<IRibbonTab>.GetEnumerator() => Items.Cast<IRibbonTab>().GetEnumerator();

        IRibbonControlGroup IRibbonControlGroupCollection.this[int index] => Items[index];
        IRibbonControlGroup IRibbonControlGroupCollection.this[string name] => ByName(name);
        IRibbonControlGroup IRibbonControlGroupCollection.Add(string name, string caption) => Insert(Items.Count, name, caption, null);
        IRibbonControlGroup IRibbonControlGroupCollection.Insert(int index, string name, string caption) => Insert(index, name, caption, null);
        bool IRibbonControlGroupCollection.Remove(IRibbonControlGroup group) => Remove(group);
        void IRibbonControlGroupCollection.Clear() => Items.ToList().ForEach(i => Remove(i));
        IEnumerator<IRibbonControlGroup> IEnumerable<IRibbonControlGroup>.GetEnumerator() => Items.Cast<IRibbonControlGroup>().GetEnumerator();

        IMapInfoControl IMapInfoControlCollection.this[int index] => Items[index];
        IMapInfoControl IMapInfoControlCollection.Add(string name, string caption, ControlType controlType) => Insert(Items.Count, name, caption, controlType);
        IMapInfoControl IMapInfoControlCollection.Insert(int index, string name, string caption, ControlType controlType) => Insert(index, name, caption, controlType);
        bool IMapInfoControlCollection.Remove(IMapInfoControl control) => Remove(control);
        IMapInfoControl IMapInfoGalleryGroupCollection.Insert(int index, string name, string caption) => Insert(index, name, caption, ControlType.GalleryGroup);
        IEnumerator<IMapInfoControl> IEnumerable<IMapInfoControl>.GetEnumerator() => Items.Cast<IMapInfoControl>().GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>
    /// One plain class for every tab, group and control the host hands out. Click() runs the control's command as a
    /// click in MapInfo Pro does.
    /// </summary>
    public class StandInControl : IRibbonTab, IRibbonControlGroup, IRibbonToolButtonControl, IRibbonSplitControl, IRibbonDropDownControl,
        IRibbonMenuItemControl, IRibbonCheckBox, IContextMenuMenuItem, IRibbonGalleryItem, IRibbonGalleryGroup, IRibbonGalleryControl,
        IRibbonCustomControl, IWrapPanel, ITextBlock, IBackStageTabItem, IBackStageOptionTab, IContextMenu
    {
        private static int _nextId;
        private readonly StandInMapInfoPro _host;

        public StandInControl(StandInMapInfoPro host, string name, string caption, ControlType controlType)
        {
            _host = host;
            Name = name;
            Caption = caption;
            ControlType = controlType;
            ControlId = ++_nextId;
            var children = new StandInCollection<IMapInfoControl>(host, name, (n, c) => new StandInControl(host, n, c, ControlType.Button));
            Children = children;
            MenuItems = new StandInCollection<IMapInfoControl>(host, name, (n, c) => new StandInControl(host, n, c, ControlType.RibbonMenuItem));
        }

        public StandInCollection<IMapInfoControl> Children { get; }

        /// <summary>Runs the control's command with its command parameter, as a click in MapInfo Pro does.</summary>
        public void Click()
        {
            _host.Record($"Click {Name}");
            if (Command != null && Command.CanExecute(CommandParameter)) Command.Execute(CommandParameter);
        }

        public string Name { get; }
        public string Caption { get; set; }
        public ControlType ControlType { get; set; }
        public int ControlId { get; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public bool IsQatItem { get; set; }
        public string KeyTip { get; set; }
        public object ContextHelpIdentifier { get; set; }
        public object HorizontalAlignment { get; set; }
        public IRibbonToolTip ToolTip { get; set; }
        public ICommandContract Command { get; set; }
        public object CommandParameter { get; set; }
        public int CommandId { get; set; }
        public string KeyGesture { get; set; }
        public Uri SmallIcon { get; set; }
        public Uri LargeIcon { get; set; }
        public bool IsLarge { get; set; }
        public Uri CollapsedImage { get; set; }
        public bool IsLauncherVisible { get; set; }
        public bool IsToggle { get; set; }
        public string Keywords { get; set; }
        public bool IsSelected { get; set; }
        public bool IsChecked { get; set; }
        public int ToolButtonId => ControlId;
        public int DrawMode { get; set; }
        public string Cursor { get; set; }
        public bool BModifierKeys { get; set; }
        public IList<int> FilterIndex { get; set; } = new List<int>();
        public bool Inline { get; set; }
        public bool IsMenuIconBarEnabled { get; set; }
        public bool IsManipulationEnabled { get; set; }
        public double ExpandWidth { get; set; }
        public double ExpandHeight { get; set; }
        public double ItemWidth { get; set; }
        public double ItemHeight { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public object Orientation { get; set; }
        public double LeftMargin { get; set; }
        public double RightMargin { get; set; }
        public double TopMargin { get; set; }
        public double BottomMargin { get; set; }
        public double FontSize { get; set; }
        public NativeHandleContractInsulator Content { get; private set; }

        public IMapInfoControlCollection Controls => Children;
        public IMapInfoControlCollection MenuItems { get; }
        IRibbonControlGroupCollection IRibbonTab.Groups => Children;
        IMapInfoGalleryGroupCollection IRibbonGalleryControl.Groups => Children;

        public void AddFilter(string filter) => _host.Record($"AddFilter {Name}: {filter}");

        public void SetContent(NativeHandleContractInsulator content)
        {
            Content = content;
            _host.Record($"SetContent {Name}");
        }

        public IMapInfoControl AddOption(string groupName, string name, string caption, string groupCaption, ControlType controlType)
        {
            return Controls.Add(name, caption, controlType);
        }

        public void RemoveOption(IMapInfoControl option, string groupName) => Controls.Remove(option);
    }

    public class StandInBackStage : IBackStage
    {
        private readonly StandInMapInfoPro _host;
        private readonly Dictionary<BackStageTabs, StandInControl> _tabs = new Dictionary<BackStageTabs, StandInControl>();
        private readonly StandInControl _optionTab;
        private readonly StandInControl _root;

        public StandInBackStage(StandInMapInfoPro host)
        {
            _host = host;
            _root = new StandInControl(host, "BackStage", "BackStage", ControlType.Root);
            _optionTab = new StandInControl(host, "Options", "Options", ControlType.BackStageTabItem);
        }

        public IMapInfoControlCollection Controls => _root.Controls;

        public IBackStageTabItem GetBackStageTab(BackStageTabs tab)
        {
            if (!_tabs.TryGetValue(tab, out var item))
                _tabs[tab] = item = new StandInControl(_host, tab.ToString(), tab.ToString(), ControlType.BackStageTabItem);
            return item;
        }

        public IBackStageOptionTab GetBackStageOptionTab() => _optionTab;
    }

    public class StandInContextMenus : IContextMenus
    {
        private readonly StandInMapInfoPro _host;
        private readonly Dictionary<ContextMenuId, StandInControl> _menus = new Dictionary<ContextMenuId, StandInControl>();

        public StandInContextMenus(StandInMapInfoPro host)
        {
            _host = host;
            MapMiniToolBar = new StandInControl(host, "MapMiniToolBar", "MapMiniToolBar", ControlType.ControlTypeToolBar);
        }

        public IContextMenu MapMiniToolBar { get; }

        public IContextMenu GetContextMenu(ContextMenuId menuId)
        {
            if (!_menus.TryGetValue(menuId, out var menu))
                _menus[menuId] = menu = new StandInControl(_host, menuId.ToString(), menuId.ToString(), ControlType.ContextMenuItem);
            return menu;
        }
    }

    public class StandInDockingManager : IDockingManager
    {
        private readonly StandInMapInfoPro _host;
        private readonly Dictionary<string, string> _properties = new Dictionary<string, string>();
        private IWindowInfo _activeWindow;

        public StandInDockingManager(StandInMapInfoPro host)
        {
            _host = host;
        }

        public string GetDockingManagerProperty(IWindowInfo window, string property)
        {
            _properties.TryGetValue(window?.WindowId + "." + property, out var value);
            return value;
        }

        public void SetDockingManagerProperty(IWindowInfo window, string property, string value)
        {
            _properties[window?.WindowId + "." + property] = value;
            _host.Record($"Docking {window?.WindowId}: {property} = {value}");
        }

        public IWindowInfo FrontDocumentWindow => _host.Windows.Items.FirstOrDefault();

        public IWindowInfo ActiveWindow
        {
            get => _activeWindow;
            set
            {
                _activeWindow = value;
                _host.Record($"Docking ActiveWindow = {value?.WindowId}");
            }
        }

        public void CreateTabGroup(IWindowInfo window, object orientation) => _host.Record($"Docking CreateTabGroup {window?.WindowId} {orientation}");

        public void AddToExistingTabGroup(IWindowInfo groupWindow, IWindowInfo window) => _host.Record($"Docking AddToExistingTabGroup {groupWindow?.WindowId} {window?.WindowId}");

        public void RemoveFromTabGroup(IWindowInfo window) => _host.Record($"Docking RemoveFromTabGroup {window?.WindowId}");

        public IWindowInfo DockUserControl(NativeHandleContractInsulator content, string title, IEnumerable<KeyValuePair<string, string>> properties)
        {
            var window = _host.Windows.Add(title, WindowType.Document);
            _host.Record($"Docking DockUserControl {window.WindowId} \"{title}\"");
            foreach (var p in properties ?? Enumerable.Empty<KeyValuePair<string, string>>()) SetDockingManagerProperty(window, p.Key, p.Value);
            return window;
        }
    }

    public class StandInWindow : IWindowInfo
    {
        public int WindowId { get; set; }
        public string Name { get; set; }
        public WindowType WindowType { get; set; }
        public bool IsEmbedded { get; set; }
        public bool IsReparented { get; set; }
        public bool Visible { get; set; } = true;
        public string WindowGroup { get; set; }
        public bool Closed { get; private set; }
        public void Close(bool interactive) => Closed = true;
    }

    /// <summary>The host's document windows; a caller adds the windows a run needs.</summary>
    public class StandInWindows : IWindows
    {
        public List<StandInWindow> Items { get; } = new List<StandInWindow>();

        public StandInWindow Add(string name, WindowType windowType)
        {
            var window = new StandInWindow { WindowId = Items.Count == 0 ? 1 : Items.Max(w => w.WindowId) + 1, Name = name, WindowType = windowType };
            Items.Add(window);
            return window;
        }

        public IWindowInfo FromId(int windowId) => Items.FirstOrDefault(w => w.WindowId == windowId);
        public IEnumerator<IWindowInfo> GetEnumerator() => Items.Cast<IWindowInfo>().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>The host's open tables; a caller adds the tables a run needs, OpenTable adds one by its alias.</summary>
    public class StandInCatalog : ICatalog, ITables
    {
        public List<StandInTable> Items { get; } = new List<StandInTable>();
        public ITables Tables => this;
        public int Count => Items.Count;
        public ITable this[string alias] => Items.FirstOrDefault(t => string.Equals(t.Alias, alias, StringComparison.OrdinalIgnoreCase));
        public List<string> Selection { get; } = new List<string>();
        public string SelectionTable { get; set; }

        public ITable OpenTable(string path, string alias, bool interactive)
        {
            var table = new StandInTable { Alias = alias ?? System.IO.Path.GetFileNameWithoutExtension(path), Path = path };
            Items.Add(table);
            return table;
        }

        public void CloseAllTables(bool interactive) => Items.Clear();
        public int SelectionCount() => Selection.Count;
        public ITable SelectionBaseTable() => SelectionTable == null ? null : this[SelectionTable];
        public ITable ConvertSelectionToTable() => SelectionBaseTable();
        public ITable HiddenTable(string alias) => this[alias];
        public IEnumerator<ITable> GetEnumerator() => Items.Cast<ITable>().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class StandInTable : ITable
    {
        public string Alias { get; set; }
        public string Path { get; set; }
        public TableType TableType { get; set; }
        public bool IsMappable { get; set; }
        public bool IsReadOnly { get; set; }
        public List<StandInColumn> ColumnList { get; } = new List<StandInColumn>();
        public IEnumerable<IColumn> Columns => ColumnList;
        public string CoordSysWithoutBounds { get; set; }
        public string MappableTableName { get; set; }
        public string FullPath => Path;
        public bool IsTemporary { get; set; }
        public bool IsHidden { get; set; }
        public long Rows { get; set; }
        public long RowCount() => Rows;
        public bool Closed { get; private set; }
        public void Close(bool interactive) => Closed = true;
    }

    public class StandInColumn : IColumn
    {
        public string Name { get; set; }
    }

    public class StandInBackgroundTasks : IBackgroundTasks
    {
        private readonly StandInMapInfoPro _host;

        public StandInBackgroundTasks(StandInMapInfoPro host)
        {
            _host = host;
        }

        public List<ITimedTask> Tasks { get; } = new List<ITimedTask>();

        public void AddTask(ITimedTask task, bool start)
        {
            Tasks.Add(task);
            _host.Record($"BackgroundTask {task.Name}" + (start ? " (start)" : ""));
        }
    }
}
