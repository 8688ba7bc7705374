// Stand-in for MapInfo Pro's .NET API (MapInfo.Types.dll of MapInfo Pro 64-bit): only the interfaces and members the
// project's add-ins use. StandInMapInfoPro.cs implements them as a recording host.
using System;
using System.AddIn.Contract;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media.Imaging;
using MapInfo.Geometry;
using MapInfo.Types.Data;

namespace MapInfo.Types
{
    /// <summary>The host application as an add-in sees it.</summary>
    public interface IMapInfoPro
    {
        void RunMapBasicCommand(string command, bool interactive = false);
        string EvalMapBasicCommand(string command);
        IMapBasicApplication GetMapBasicApplication(string mbxName);
        IEnumerable<IMapBasicApplication> MapBasicApplications { get; }
        IMapInfoRibbon Ribbon { get; }
        IBackStage BackStage { get; }
        IContextMenus ContextMenus { get; }
        IDockingManager DockingManager { get; }
        IWindows Windows { get; }
        ICatalog Catalog { get; }
        void ShowNotification(NotificationObject notification);
        void SetCurrentCustomTool(int toolId);
        int RegisterCustomTool(string callingHandler, int drawMode, string cursor);
        void UnRegisterCustomTool(int toolId);
        void OpenHelp(int helpId);
        void LogEvent(string mbxName, string eventType, Dictionary<string, string> eventDetails = null);
        string GetPbId(IntPtr ownerWindow);
        IDictionary<WindowType, IDictionary<char, MapInfo.Commands.MappedKeyCommand>> WindowKeyShortcuts { get; }
        IntPtr MainHwnd { get; }
        IBackgroundTasks BackgroundTasks { get; }
    }

    /// <summary>A running MapBasic application (.mbx) in the host.</summary>
    public interface IMapBasicApplication
    {
        string Name { get; }
        string MbxFileName { get; }
        string MbxPath { get; }
        bool IsActive { get; }
        IMapBasicGlobalVariable GetGlobalVariable(string name);
        string EvaluateMapBasicFunction(string functionName, params string[] parameters);
        void CallMapBasicSubroutine(string subroutineName, params string[] parameters);
    }

    public interface IMapBasicGlobalVariable
    {
        string Name { get; }
        string Value { get; set; }
    }

    public interface IMapInfoRibbon
    {
        IRibbonTabCollection Tabs { get; }
        IEnumerable<IContextualTabGroup> ContextualTabGroups { get; }
    }

    public interface IRibbonTabCollection : IEnumerable<IRibbonTab>
    {
        int Count { get; }
        IRibbonTab Add(string name, string caption);
        IRibbonTab this[int index] { get; }
        IRibbonTab this[string name] { get; }
        IRibbonTab Insert(int index, string name, string caption);
        bool Remove(IRibbonTab tab);
    }

    public interface IContextualTabGroup
    {
        string Name { get; }
        IRibbonTabCollection Tabs { get; }
    }

    public interface IRibbonTab
    {
        string Name { get; }
        string Caption { get; set; }
        bool Visible { get; set; }
        string KeyTip { get; set; }
        IRibbonToolTip ToolTip { get; set; }
        IRibbonControlGroupCollection Groups { get; }
    }

    public interface IRibbonControlGroupCollection : IEnumerable<IRibbonControlGroup>
    {
        int Count { get; }
        IRibbonControlGroup Add(string name, string caption);
        IRibbonControlGroup this[int index] { get; }
        IRibbonControlGroup this[string name] { get; }
        IRibbonControlGroup Insert(int index, string name, string caption);
        bool Remove(IRibbonControlGroup group);
        void Clear();
    }

    /// <summary>A control of the ribbon, a backstage tab, a context menu or a mini toolbar.</summary>
    public interface IMapInfoControl
    {
        string Name { get; }
        string Caption { get; set; }
        ControlType ControlType { get; }
        int ControlId { get; }
        bool Visible { get; set; }
        bool Enabled { get; set; }
        bool IsQatItem { get; set; }
        string KeyTip { get; set; }
        object ContextHelpIdentifier { get; set; }
        /// <summary>A System.Windows.HorizontalAlignment (typed object: the interface holds no WPF type, see MapInfoProExtensions).</summary>
        object HorizontalAlignment { get; set; }
        IRibbonToolTip ToolTip { get; set; }
    }

    public interface IMapInfoControlCollection : IEnumerable<IMapInfoControl>
    {
        int Count { get; }
        IMapInfoControl Add(string name, string caption, ControlType controlType);
        IMapInfoControl this[int index] { get; }
        IMapInfoControl Insert(int index, string name, string caption, ControlType controlType);
        bool Remove(IMapInfoControl control);
    }

    public interface IControlGroup : IMapInfoControl
    {
        IMapInfoControlCollection Controls { get; }
    }

    public interface ICommandControl : IMapInfoControl
    {
        ICommandContract Command { get; set; }
        object CommandParameter { get; set; }
        int CommandId { get; set; }
        string KeyGesture { get; set; }
    }

    public interface IImageControl : IMapInfoControl
    {
        Uri SmallIcon { get; set; }
        Uri LargeIcon { get; set; }
        bool IsLarge { get; set; }
    }

    public interface IRibbonControlGroup : IControlGroup
    {
        Uri CollapsedImage { get; set; }
        bool IsLauncherVisible { get; set; }
    }

    public interface IRibbonButtonControl : ICommandControl, IImageControl
    {
        bool IsToggle { get; set; }
        string Keywords { get; set; }
        bool IsSelected { get; set; }
    }

    public interface IRibbonToolButtonControl : IRibbonButtonControl
    {
        int ToolButtonId { get; }
        int DrawMode { get; set; }
        string Cursor { get; set; }
        bool BModifierKeys { get; set; }
    }

    public interface IRibbonSplitControl : IRibbonButtonControl, IControlGroup
    {
    }

    public interface IRibbonDropDownControl : IImageControl, IControlGroup
    {
    }

    public interface IRibbonMenuItemControl : ICommandControl, IImageControl
    {
    }

    public interface IRibbonCheckBox : ICommandControl
    {
        bool IsChecked { get; set; }
    }

    public interface IContextMenuMenuItem : ICommandControl, IImageControl
    {
    }

    public interface IRibbonGalleryItem : ICommandControl, IImageControl
    {
    }

    public interface IRibbonGalleryGroup : IControlGroup
    {
        IList<int> FilterIndex { get; set; }
    }

    public interface IMapInfoGalleryGroupCollection : IEnumerable<IMapInfoControl>
    {
        int Count { get; }
        IMapInfoControl Insert(int index, string name, string caption);
    }

    public interface IRibbonGalleryControl : IImageControl, IControlGroup
    {
        IMapInfoGalleryGroupCollection Groups { get; }
        IMapInfoControlCollection MenuItems { get; }
        void AddFilter(string filter);
        bool Inline { get; set; }
        bool IsMenuIconBarEnabled { get; set; }
        bool IsManipulationEnabled { get; set; }
        double ExpandWidth { get; set; }
        double ExpandHeight { get; set; }
        double ItemWidth { get; set; }
        double ItemHeight { get; set; }
        double Width { get; set; }
        double Height { get; set; }
    }

    /// <summary>A control that shows the add-in's own WPF content.</summary>
    public interface IRibbonCustomControl : IMapInfoControl
    {
        void SetContent(NativeHandleContractInsulator content);
    }

    public interface IStackPanel : IControlGroup
    {
        /// <summary>A System.Windows.Controls.Orientation (typed object: the interface holds no WPF type).</summary>
        object Orientation { get; set; }
    }

    public interface IWrapPanel : IStackPanel
    {
        double LeftMargin { get; set; }
        double RightMargin { get; set; }
        double BottomMargin { get; set; }
    }

    public interface ITextBlock : IMapInfoControl
    {
        double FontSize { get; set; }
        double LeftMargin { get; set; }
        double TopMargin { get; set; }
        double BottomMargin { get; set; }
    }

    public interface IRibbonToolTip
    {
        string ToolTipText { get; set; }
        string ToolTipDescription { get; set; }
        string ToolTipDisabledText { get; set; }
    }

    /// <summary>The command a control runs; made from an ICommand by CommandAdapters.</summary>
    public interface ICommandContract
    {
        bool CanExecute(object parameter);
        void Execute(object parameter);
    }

    public interface IBackStage
    {
        IMapInfoControlCollection Controls { get; }
        IBackStageTabItem GetBackStageTab(BackStageTabs tab);
        IBackStageOptionTab GetBackStageOptionTab();
    }

    public interface IBackStageTabItem : IControlGroup
    {
    }

    public interface IBackStageOptionTab : IControlGroup
    {
        IMapInfoControl AddOption(string groupName, string name, string caption, string groupCaption, ControlType controlType);
        void RemoveOption(IMapInfoControl option, string groupName);
    }

    public interface IContextMenus
    {
        IContextMenu GetContextMenu(ContextMenuId menuId);
        IContextMenu MapMiniToolBar { get; }
    }

    public interface IContextMenu : IControlGroup
    {
    }

    public interface IDockingManager
    {
        string GetDockingManagerProperty(IWindowInfo window, string property);
        void SetDockingManagerProperty(IWindowInfo window, string property, string value);
        IWindowInfo FrontDocumentWindow { get; }
        IWindowInfo ActiveWindow { get; set; }
        void CreateTabGroup(IWindowInfo window, object orientation);
        void AddToExistingTabGroup(IWindowInfo groupWindow, IWindowInfo window);
        void RemoveFromTabGroup(IWindowInfo window);
        IWindowInfo DockUserControl(NativeHandleContractInsulator content, string title, IEnumerable<KeyValuePair<string, string>> properties);
    }

    public interface IWindows : IEnumerable<IWindowInfo>
    {
        IWindowInfo FromId(int windowId);
    }

    /// <summary>A document window of the host (map, browser, layout …).</summary>
    public interface IWindowInfo
    {
        int WindowId { get; }
        string Name { get; }
        WindowType WindowType { get; }
        bool IsEmbedded { get; }
        bool IsReparented { get; }
        bool Visible { get; set; }
        string WindowGroup { get; set; }
        void Close(bool interactive);
    }

    public interface ICatalog
    {
        ITables Tables { get; }
        ITable OpenTable(string path, string alias, bool interactive);
        void CloseAllTables(bool interactive);
        int SelectionCount();
        ITable SelectionBaseTable();
        ITable ConvertSelectionToTable();
        ITable HiddenTable(string alias);
    }

    public class NotificationObject
    {
        public string Title { get; set; }
        public string Message { get; set; }
        public int TimeToShow { get; set; }
        public NotificationType Type { get; set; }
    }

    public class MapInfoRibbonToolTip : IRibbonToolTip
    {
        public string ToolTipText { get; set; }
        public string ToolTipDescription { get; set; }
        public string ToolTipDisabledText { get; set; }
        public bool ShowSimpleToolTip { get; set; }
        public bool ShowOnDisabled { get; set; }
        public bool ShowHelpText { get; set; }
        public object Placement { get; set; }
        public double HorizontalOffSet { get; set; }
        public double VerticalOffSet { get; set; }
    }

    /// <summary>Wraps the WPF content of an add-in for the host (IRibbonCustomControl.SetContent).</summary>
    public class NativeHandleContractInsulator
    {
        public NativeHandleContractInsulator(INativeHandleContract contract)
        {
            Contract = contract;
        }

        /// <summary>The INativeHandleContract (typed object, so the type loads where System.AddIn is missing, as on Mono).</summary>
        public object Contract { get; }

        public string Name { get; set; }
    }

    /// <summary>
    /// The host's members whose signatures name WPF types. They stand here, outside IMapInfoPro, because Mono (where the
    /// tests and the host example run) has no WPF: an interface naming a WPF type cannot be loaded there at all.
    /// </summary>
    public static class MapInfoProExtensions
    {
        public static string GetPbId(this IMapInfoPro pro, Window ownerWindow) => pro.GetPbId(IntPtr.Zero);

        // The stand-in draws no style swatches (MapInfo Pro's renderer is not rebuilt): it records the request.
        public static BitmapImage DrawPointStyleSwatch(this IMapInfoPro pro, System.Drawing.Size size, string symbolStyle) => Swatch(pro, "Point", symbolStyle);
        public static BitmapImage DrawLineStyleSwatch(this IMapInfoPro pro, System.Drawing.Size size, DPoint[] points, string penStyle) => Swatch(pro, "Line", penStyle);
        public static BitmapImage DrawRegionStyleSwatch(this IMapInfoPro pro, System.Drawing.Size size, DPoint[] points, string penBrushStyle) => Swatch(pro, "Region", penBrushStyle);

        private static BitmapImage Swatch(IMapInfoPro pro, string kind, string style)
        {
            (pro as StandInMapInfoPro)?.Record($"Draw{kind}StyleSwatch {style}");
            return null;
        }
    }

    /// <summary>Turns the add-in's WPF command into the contract a control runs.</summary>
    public static class CommandAdapters
    {
        public static ICommandContract ViewToContractAdapter(System.Windows.Input.ICommand command)
        {
            return new CommandContract(command);
        }

        private class CommandContract : ICommandContract
        {
            private readonly System.Windows.Input.ICommand _command;

            public CommandContract(System.Windows.Input.ICommand command)
            {
                _command = command;
            }

            public bool CanExecute(object parameter) => _command.CanExecute(parameter);

            public void Execute(object parameter) => _command.Execute(parameter);
        }
    }

    public class MapInfoProExitingEventArgs : EventArgs
    {
    }

    public class WorkSpaceEventArgs : EventArgs
    {
        public string Path { get; set; }
    }

    public class TableEventArgs : EventArgs
    {
        public string TableAlias { get; set; }
    }

    public class LayerEventArgs : EventArgs
    {
        public LayerEventTypes EventType { get; set; }
        public IWindowInfo WindowInfo { get; set; }
        public int LayerNumber { get; set; }
        public bool IsGroupLayer { get; set; }
    }

    public class ProgramsChangedEventArgs : EventArgs
    {
    }

    /// <summary>What the host throws when a MapBasic statement fails.</summary>
    public class MapBasicException : Exception
    {
        public MapBasicException(string message, int errorCode = 0) : base(message)
        {
            ErrorCode = errorCode;
        }

        public int ErrorCode { get; }
    }

    public class SelectionChangedEventArgs : EventArgs
    {
        public int RowCount { get; set; }
        public string BaseTable { get; set; }
    }
}
