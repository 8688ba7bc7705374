using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Interop;
using CynoDor.Gis.MapInfo64.AddIn;
using CynoDor.Gis.MapInfo64.Extensions;
using CynoDor.GeoTracker.Types;
using static CynoDor.GeoTracker.Types.Data;
using CynoDor.GeoTracker.ViewModels;
using CynoDor.Project.Contracts.Annotations;
using CynoDor.RibbonSDK;
using CynoDor.SharedUI.Services.Contracts;
using CynoDor.SharedUI.Windows.About.ViewModels;
using MapInfo.Types;
using Addin = CynoDor.RibbonSDK.Addin;

namespace CynoDor.GeoTracker
{
    /// <inheritdoc />
    /// <summary>
    /// This class must implement <see cref="T:CynoDor.RibbonSDK.Addin" />, <see cref="T:MapInfo.Types.IMapInfoAddIn" />, <see cref="T:System.IDisposable" /> or <see cref="T:System.ComponentModel.INotifyPropertyChanged" />. It defines the functionality available from MapInfo.
    /// All functions defined with 'FunctionName' can be called per Mapbasic statement 'Run Command'.
    /// </summary>
    public class GeoTrackerAddIn : Addin
    {

        /// <summary>
        /// The tracker
        /// </summary>
        private Tracker.GeoTracker GeoTracker { get; set; }

        /// <inheritdoc />
        /// <summary>
        /// Called while the GeoTrackerAddIn is loaded. Gets the running MapInfo application reference.
        /// </summary>
        /// <param name="mapInfoApplication">Running MapInfo application</param>
        /// <param name="mbxname"></param>
        public override void Initialize(IMapInfoPro mapInfoApplication, string mbxname)
        {
            // Base initialization must run first because Globals.Info.Init reads this.Gis.
            base.Initialize(mapInfoApplication, mbxname);
            // setup globals
            Globals.Info.Init(mapInfoApplication, this.Gis, this);
        }

        /// <summary>
        /// Is called after Initialize when the addin is loaded
        /// </summary>
        protected override void AddinLoaded()
        {
            // The tracker is created here rather than in Initialize, so commands that arrive
            // before AddinLoaded find it null.
            this.GeoTracker = new Tracker.GeoTracker();
            this.CheckLicense();
        }

        /// <inheritdoc/>
        /// <summary>
        /// Is called before unloading mbx per: Run Commadn "STOP MAPINFO"
        /// </summary>
        public override void Unload()
        {
            try
            {
                // The null check covers unloading before AddinLoaded has created the tracker.
                this.GeoTracker?.StopAndClearAll();
                base.Unload();
            }
            catch (Exception e)
            {
                Globals.Info.Protocol.Write(e);
            }
        }

        /// <summary>
        /// The HandleCommand is called when the user clicks one of the GeoTraxApp's ribbon elements.
        /// </summary>
        /// <param name="control">The RibbonTabItem contains information about the ribbon and the just clicked GUI element.<br/>
        /// RibbonTabItem becomes null if the function was called by a Menupoint. Use <see cref="P:CynoDor.RibbonSDK.Addin.RibbonBuilder">RibbonBuilder</see> to get the control.</param>
        /// <param name="functionName">The action name. Must be defined in the "menudefinition.xml". Function can be called per run-command.</param>
        /// <param name="parameters">Function parameters</param>
        /// <code>
        /// xml example:
        /// &lt;Parameter dialogFunctionID="0"&gt;0&lt;/Parameter&gt;
        ///  &lt;Parameter dialogFunctionID="1"&gt;10&lt;/Parameter&gt;
        /// 
        /// Mapbasic:
        /// run command "FunctionName", 0, 10
        /// </code>
        /// <returns>TRUE if function was performed successfully</returns>
        public override bool HandleCommand(IMapInfoControl control, string functionName, params string[] parameters)
        {
            try
            {
                // Menu items pass a null control, so it is looked up by function name to keep
                // TrackPosition working.
                if (control == null)
                {
                    // Since 1.2.3 the GeoTraxAp has two ways of calling this method - via ribbon die control is assigned,
                    // and via MenuItems the control is null
                    control = RibbonBuilder.GetMapInfoControl(functionName);
                }

                switch (functionName)

                {
                    case "TrackPosition":
                        // Returning true on a failed license check reports the command as handled,
                        // so no fallback runs.
                        if (!this.CheckLicense()) return true;
                        // Any first parameter other than "time", or no parameter at all, selects
                        // distance tracking.
                        var type = parameters.FirstOrDefault() == "time" ? TrackTypeEnum.Time : TrackTypeEnum.Distance;
                        this.TrackPosition(control, type);
                        break;
                    case "Record":
                        if (!this.CheckLicense()) return true;
                        this.Record();
                        break;
                    case nameof(this.Stop):
                        this.Stop();
                        break;
                    case "Info":
                        if (!this.CheckLicense()) return true;
                        this.Info();
                        break;
                    case "RecordSinglePoint":
                        if (!this.CheckLicense()) return true;
                        this.RecordSinglePoint();
                        break;
                    case "Settings":
                        var advanced = parameters.FirstOrDefault() == "advanced";
                        this.Settings(advanced);
                        break;
                    case "About":
                        this.About();
                        break;
                    default:
                        return false;
                }
                // Only unknown function names fall through to false; known ones return true even
                // when they did nothing.
                return true;
            }
            catch (Exception e)
            {
                Globals.Info.Protocol.Write(e);
                Globals.Info.MessageBox.Show(
                    $"Error during execution of {functionName.Highlight()}:{Environment.NewLine}{e.Message}", 
                    "Error", 
                    MessageIcon.Error);
            }

            // Reached only after an exception that was already logged and shown.
            return false;
        }

        /// <summary>
        /// The ribbon toggle's state decides the action; if starting or stopping fails, the toggle
        /// is reset to match the tracker.
        /// </summary>
        private void TrackPosition(IMapInfoControl control, TrackTypeEnum trackingType)
        {
            if (control.IsSelected())
            {
                if (!this.GeoTracker.StartTracking(trackingType))
                    control.SetIsSelected(false);
            }
            else
                if (!this.GeoTracker.StopTracking())
                    control.SetIsSelected(true);
        }

        private void Record()
        {
            if (this.GeoTracker.IsRecording)
                return;

            if (this.GeoTracker.StartRecording(Globals.Info.RecordingType))
            {
                RibbonBuilder.AlterControlEnable("Stop", true);
                RibbonBuilder.AlterControlEnable(nameof(this.Record), false);
            }
        }
        private void Stop()
        {
            if (!this.GeoTracker.IsRecording)
                return;

            // Ribbon buttons are swapped when StopRecording fails or recording has actually ended,
            // leaving Record enabled and Stop disabled.
            if (!this.GeoTracker.StopRecording() || !this.GeoTracker.IsRecording)
            {
                RibbonBuilder.AlterControlEnable("Record", true);
                RibbonBuilder.AlterControlEnable(nameof(this.Stop), false);
            }
        }

        private void RecordSinglePoint()
        {
            try
            {
                // Errors are only logged, so a failed single-point capture never shows a message
                // box.
                this.GeoTracker.RecordCurrentPosition();
            }
            catch (Exception ex)
            {
                Globals.Info.Protocol.Write(ex);
                Console.WriteLine(ex);
            }
        }

        private void Info()
        {
            var posTask = this.GeoTracker.GetCurrentPosition();
            // Blocks the UI thread until the position task completes.
            var position = posTask.Result;

            // When the position is missing or unknown, no dialog is shown.
            if (position is null || position.IsUnknown)
            {
                return;
            }

            var vm = new PositionInfoViewModel(position);

            this.ShowModalView(vm);
        }

        private void Settings(bool advanced)
        {
            // Settings cannot change while tracking or recording is active.
            if (this.GeoTracker.IsRecording || this.GeoTracker.IsTracking)
            {
                Globals.Info.MessageBox.Show(
                    Globals.Info.GetResourceString(UiResourceKey.MsgSettingsNotAvailable), 
                    "Error",
                    MessageIcon.Error);
                return;
            }

            // The tracker stays paused while the modal dialog is open and is resumed even if the
            // dialog is cancelled.
            this.GeoTracker.IsPaused = true;

            var vm = new TrackingSettingsViewModel(advanced);

            var result = this.ShowModalView(vm);

            // Settings are applied only on an explicit OK; a false or null dialog result discards
            // them.
            if (result == true)
                this.GeoTracker.ApplySettings();

            this.GeoTracker.IsPaused = false;
        }

        private void About()
        {
            var vm = new AboutViewModel(typeof(GeoTrackerAddIn).Assembly);

            vm.AddDirectoryPath();
            vm.AddSystemAndSupportInfo();

            this.ShowModalView(vm);
        }
        private bool CheckLicense()
        {
            return true;
        }

        /// <summary>
        /// Just a helper method for displaying a view which is owned by MapInfo
        /// </summary>
        /// <param name="viewmodel"></param>
        /// <param name="settings"></param>
        private void ShowView(object viewmodel, dynamic settings = null)
        {
            var windowManager = new WindowManagerEx();
            var win = windowManager.GetView(viewmodel, false, null, settings);
            // The owner is set before Show so the window stacks above the MapInfo main window.
            this.SetOwner(win);
            win.Show();
        }

        /// <summary>
        /// Just a helper method for displaying a view which is owned by MapInfo
        /// </summary>
        /// <param name="viewmodel"></param>
        /// <param name="settings"></param>
        private bool? ShowModalView(object viewmodel, dynamic settings = null)
        {
            var windowManager = new WindowManagerEx();
            var win = windowManager.GetView(viewmodel, true, null, settings);
            this.SetOwner(win);
            return win.ShowDialog();
        }

        /// <summary>
        /// Makes view a child of MapInfo Parent window
        /// </summary>
        /// <param name="window"></param>
        private void SetOwner(Window window)
        {
            SetWindowOwnerGis(window);
            // The Closed handler releases the owner and DataContext so the closed window does not
            // keep the view model alive.
            window.Closed += WindowOnClosed;
        }

        /// <summary>
        /// Makes view a child of MapInfo Parent window
        /// </summary>
        /// <param name="tag"></param>
        private void SetOwner(string tag)
        {
            // Every open window whose Name equals tag is given the MapInfo owner, not only the
            // first one.
            foreach (Window win in Application.Current.Windows)
            {
                if (win.Name != tag) continue;
                this.SetWindowOwnerGis(win);
                win.Closed += WindowOnClosed;
            }
        }

        private static void WindowOnClosed(object sender, EventArgs eventArgs)
        {
            var win = sender as Window;
            if(win is null) return;
            win.Owner = null;
            // Unsubscribes so the static handler does not keep a reference to the window.
            win.Closed -= WindowOnClosed;
            win.DataContext = null;

        }

        public void Dispose()
        {
            this.CleanUp();
        }

        private void CleanUp()
        {
            GC.Collect();
        }

        /// <summary>
        /// Sets a window to the MapInfo main window
        /// </summary>
        /// <param name="win"></param>
        private void SetWindowOwnerGis(Window win)
        {
            // The helper is only needed for its side effect of setting the native owner handle.
            var helper = new WindowInteropHelper(win)
            {
                Owner = MapInfoProAddInBase.MapInfoApplication.MainHwnd
            };
        }

        #region MapBasic API

        /// <summary>
        /// Returns the app Version number, eg. version: 8.0, and digits: 2 -> "8.0"
        /// </summary>
        /// <param name="digits">Numbers of digits</param>
        /// <returns></returns>
        [MapbasicAPI]
        public static string GetAppVersion(int digits)
        {
            return Globals.Info.AppVersion.ToString(digits);
        }

        /// <summary>
        /// Returns the app Version number as integer, eg. version: 7.1 -> 710
        /// </summary>
        [MapbasicAPI]
        public static int GetAppVersionInt()
        {
            // Build and revision are ignored. Example: 7.1 gives 7*100 + 1*10 = 710, so minor
            // versions above 9 run into the next major value.
            return Globals.Info.AppVersion.Major * 100 + Globals.Info.AppVersion.Minor * 10;
        }

        private class WindowManagerEx : Caliburn.Micro.WindowManager
        {
            public Window GetView(object rootModel, bool isDialog, object context, IDictionary<string, object> settings)
            {
                // Blocks on the async window creation so callers can use the window synchronously.
                return this.CreateWindowAsync(rootModel, isDialog, context, settings).Result;
            }
        }

        #endregion
    }
}
