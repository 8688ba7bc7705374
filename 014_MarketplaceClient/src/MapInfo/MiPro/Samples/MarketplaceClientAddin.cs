/*
 * Adds a Marketplace command to the host's Home ribbon and opens a docked, web-based store pane
 * when it is used. Initialize runs the base setup first, subscribes to window-closing and help
 * events, records the local app-data and tool folders for the content-storage factory, and then
 * adds the ribbon button. The button's DelegateCommand sends clicks to LoadMarketplaceWindow,
 * which builds the view and docking window once and afterwards only makes the pane visible. The
 * static window references are shared with the closing handler, which clears them so the next
 * click builds a new pane. Unload detaches the handlers, closes the pane and removes the button.
 */
using System;
using System.Windows;
using System.Windows.Input;
using MapInfo.Types;
using System.Reflection;
using System.AddIn.Pipeline;
using MapInfo.Events;
using System.Collections.Generic;
using MarketplaceClient;
using MarketplaceClient.View;
using MarketplaceContentManagement.LocalAppInfoStorage;
using AddinUtilities;
using Properties = MarketplaceClient.Properties;

namespace MapInfo.MiPro.Samples
{
    /// <summary>
    /// Derives from MapInfoProAddInBase, so MapInfoApplication, MapInfoEvents and ThisApplication
    /// are static and hold values only after base.Initialize has run.
    /// </summary>
    public class MarketplaceClientAddin : MapInfoProAddInBase
    {
        /// <summary>
        /// Assigned in Initialize and used by GetPbId to reach the host and its main window handle.
        /// </summary>
        protected IMapInfoPro _mapInfoApplication;
        protected IMapInfoEvents _mapInfoEvent;
        /// <summary>
        /// Static so the static PreviewWindowClosing handler can compare it and clear it; null
        /// means no pane exists, and the next click creates one.
        /// </summary>
        private static IWindowInfo _marketplaceWindow;
        private static MiMarketplaceView _mainStoreWindow;
        private IRibbonButtonControl _marketplaceAddinButton;
        private IControlGroup _toolsGroup;

        public override void Initialize(IMapInfoPro mapInfoApplication, string mbxname)
        {
            // Must come first: it sets the static MapInfoApplication and MapInfoEvents that the
            // next lines subscribe to and that AddMarketplaceButton reads.
            base.Initialize(mapInfoApplication, mbxname);
            _mapInfoApplication = mapInfoApplication;
            MapInfoEvents.PreviewWindowClosing += MapInfoEvents_PreviewWindowClosing;
            MapInfoEvents.HelpExecuted += MapInfoEvents_HelpExecuted;
            AppInfoStorageFactory.LocalAppDataFolderMiPro = Common.GetLocalAppDataDirForMiPro(_mapInfoApplication);
            AppInfoStorageFactory.ToolFolder = Common.GetToolDirectory(ThisApplication);
            AddMarketplaceButton();
        }

        private void AddMarketplaceButton()
        {
            // If the Home tab lookup yields null, the null-conditional chain leaves _toolsGroup
            // and the button null, and the setup block below is skipped.
            _toolsGroup = MapInfoApplication.Ribbon.Tabs["TabHome"]?.Groups["HomeTools"];
            // The as cast yields null when the added control is not a ribbon button, which also
            // skips the setup block.
            _marketplaceAddinButton =
                _toolsGroup?.Controls.Add("MarketplaceAddinButton", Properties.Resources.MarketplaceButton_Caption_Text, ControlType.RibbonButton) as IRibbonButtonControl;
            if (_marketplaceAddinButton != null)
            {
                // CommandAdapters converts the command so the host control can use it; the
                // CanExecute delegate always returns true, so the button stays enabled.
                _marketplaceAddinButton.Command = CommandAdapters.ViewToContractAdapter(new DelegateCommand(MarketplaceCommand_Executed, MarketplaceCommand_CanExecute));
                // Cosmetic settings have their own try block, so a failure in any of them still
                // leaves the button with its working command.
                try
                {
                    _marketplaceAddinButton.IsLarge = true;
                    _marketplaceAddinButton.Keywords = Properties.Resources.MarketplaceAddin_QuickSeach_Keywords;
                    _marketplaceAddinButton.KeyTip = Properties.Resources.MarketplaceButton_Keytip;
                    _marketplaceAddinButton.ContextHelpIdentifier = Constants.MarketplaceHelpId;
                    _marketplaceAddinButton.KeyGesture = Properties.Resources.MarketplaceButton_KeyGesture;
                    _marketplaceAddinButton.ToolTip = new MapInfoRibbonToolTip
                    {
                        ShowSimpleToolTip = false,
                        ToolTipDescription = Properties.Resources.MarketplaceButton_ToolTip_Description,
                        ToolTipText = Properties.Resources.MarketplaceButton_ToolTip_Text + " (v" + Assembly.GetExecutingAssembly().GetName().Version + ")",
                        ToolTipDisabledText = Properties.Resources.MarketplaceButton_ToolTip_Disabled_Text,
                        ShowOnDisabled = true,
                        HorizontalOffSet = 30,
                        VerticalOffSet = -5,
                    };
                    // Icon paths are pack URIs built from the assembly's CodeBase as an absolute
                    // file URI; the base class registers the pack scheme, and PathToUri returns
                    // null instead of throwing.
                    _marketplaceAddinButton.SmallIcon = PathToUri($"pack://addinorigin:,,,/{ new Uri(Assembly.GetExecutingAssembly().CodeBase).AbsoluteUri };component/images/mapmarker_32x32.png");
                    _marketplaceAddinButton.LargeIcon = PathToUri($"pack://addinorigin:,,,/{ new Uri(Assembly.GetExecutingAssembly().CodeBase).AbsoluteUri };component/images/mapmarker_64x64.png");
                }
                catch (Exception)
                {
                    // ignored
                }
            }
        }

        private static bool MarketplaceCommand_CanExecute(object obj)
        {
            return true;
        }

        private void MarketplaceCommand_Executed(object obj)
        {
            LoadMarketplaceWindow();
        }

        public void LoadMarketplaceWindow()
        {
            try
            {
                // Creation happens only while no pane exists; later calls go straight to setting
                // Visible.
                if (_marketplaceWindow == null)
                {
                    // Calls GetPbId with the main window handle before the view is built; the view
                    // later calls GetPbId(null) when it loads.
                    GetPbId();
                    _mainStoreWindow = new MiMarketplaceView(MapInfoApplication);
                    // Wraps the WPF view in a native-handle contract so the docking manager can
                    // host it across the add-in boundary.
                    var targetData = new NativeHandleContractInsulator(FrameworkElementAdapters.ViewToContractAdapter(_mainStoreWindow))
                    {
                        Name = _mainStoreWindow.Name
                    };
                    // Opens as a document that can float but not auto-hide; when docked it sits on
                    // the right, 400 wide.
                    var properties = new List<KeyValuePair<string, string>>
                    {
                        new KeyValuePair<string, string>("State",
                            "Document"),
                        new KeyValuePair<string, string>("CanFloat", "True"),
                        new KeyValuePair<string, string>("CanAutoHide", "False"),
                        new KeyValuePair<string, string>("Icon",
                            "pack://application:,,,/MapInfo.StyleResources;component/Images/Application/onlineStore_32x32.png"),
                        new KeyValuePair<string, string>("DesiredWidthInDockedMode", "400"),
                        new KeyValuePair<string, string>("SideInDockedMode", "Right")
                    };
                    _marketplaceWindow = MapInfoApplication.DockingManager.DockUserControl(targetData,
                        Properties.Resources.MarketplaceAddIn_Control_Title, properties);
                    // Gives the view its window reference, which raises the view's PropertyChanged
                    // for WindowInfo.
                    _mainStoreWindow.WindowInfo = _marketplaceWindow;
                    _mainStoreWindow.WindowInfo.WindowGroup = Properties.Resources.MarketplaceAddIn_Control_WindowGroup;
                    LogEvent(Constants.initEvent);
                }

                // Runs on first and later calls alike, so a hidden existing pane is shown again.
                _marketplaceWindow.Visible = true;
            }
            catch (Exception ex)
            {
                // On any failure the message is shown and both references are cleared, so the next
                // click retries creation from the start.
                MessageBox.Show(ex.Message, Properties.Resources.MarketplaceAddIn_Control_Title,
                    MessageBoxButton.OK, MessageBoxImage.Error);
                _marketplaceWindow = null;
                _mainStoreWindow = null;
            }
        }

        private void GetPbId()
        {
            // Dispatcher.Invoke runs the call synchronously on the thread that owns the static Ui
            // element.
            Ui.Dispatcher.Invoke(() => _mapInfoApplication.GetPbId(_mapInfoApplication.MainHwnd));
        }

        public static string GetAddinVersion()
        {
            return Assembly.GetExecutingAssembly().GetName().Version.ToString();
        }

        public static string GetMbResString(string stringDefine)
        {
            // Looks up resource names with an MB_ prefix, so "Title" reads MB_Title; a missing key
            // returns an empty string instead of null.
            return Properties.Resources.ResourceManager.GetString("MB_" + stringDefine) ?? string.Empty;
        }

        public static void GetHelp()
        {
            MessageBox.Show(Properties.Resources.Help_Text, Properties.Resources.MarketplaceAddIn_Control_Title, MessageBoxButton.OK, MessageBoxImage.Information);
        }

        public override void Unload()
        {
            // All steps share one try block; an exception stops the remaining steps and is logged
            // as MiMarketplaceError with its message.
            try
            {
                MapInfoEvents.HelpExecuted -= MapInfoEvents_HelpExecuted;
                MapInfoEvents.PreviewWindowClosing -= MapInfoEvents_PreviewWindowClosing;
                _mainStoreWindow = null;
                _marketplaceWindow?.Close(false);
                _marketplaceWindow = null;
                _toolsGroup?.Controls.Remove(_marketplaceAddinButton);
            }
            catch (Exception e)
            {
                LogEvent("MiMarketplaceError", new Dictionary<string, string>()
                {
                    {"error", e.Message}
                });
            }
        }

        private static void MapInfoEvents_PreviewWindowClosing(object sender, IWindowInfo e)
        {
            // Matches by WindowId so that only the Marketplace pane's closing clears the
            // references; the next click then builds a new pane.
            if (e?.WindowId == _marketplaceWindow?.WindowId) 
            { 
                _marketplaceWindow = null;
                if (_mainStoreWindow != null)
                {
                    _mainStoreWindow.WindowInfo = null;
                    _mainStoreWindow = null;
                } 
            }
        }

        private static void MapInfoEvents_HelpExecuted(object sender, IMapInfoControl e)
        {
            try
            {
                // ContextHelpIdentifier is an object; the int? cast yields null for non-int
                // values, so only an int equal to MarketplaceHelpId shows the help box.
                if ((e?.ContextHelpIdentifier as int?) == Constants.MarketplaceHelpId)
                {
                    GetHelp();
                }
            }
            catch (Exception)
            {
                // Fail silently.
            }
        }
    }

    #region DelegateCommand

    /// <summary>
    /// Minimal ICommand that forwards Execute and CanExecute to the delegates passed at
    /// construction.
    /// </summary>
    public class DelegateCommand : ICommand
    {
        public DelegateCommand()
        {
        }

        public DelegateCommand(Action<object> execute) : this(execute, null)
        {
        }

        public DelegateCommand(Action<object> execute, Predicate<object> canExecute)
        {
            _execute = execute;
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            // A null predicate means the command can always execute.
            if (_canExecute == null) return true;
            return _canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            _execute(parameter);
        }

        /// <summary>
        /// CanExecuteChanged is raised only through this method, so bound controls re-query
        /// CanExecute only when a caller invokes it.
        /// </summary>
        public void RaiseCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }

        #region Data members

        private readonly Predicate<object> _canExecute;
        private readonly Action<object> _execute;

        #endregion
    }

    #endregion
}
