/*
 * Code-behind for the position info window: it loads the window's XAML and then asks Windows to
 * draw the window with rounded corners.
 */
using CynoDor.SharedUI.Windows.TaskDialog;
using MahApps.Metro.Controls;

namespace CynoDor.GeoTracker.Views
{
    /// <summary>
    /// Interaction logic for PositionInfoView.xaml
    /// </summary>
    public partial class PositionInfoView : MetroWindow
    {
        #region ctor

        /// <summary>
        /// Standard ctor
        /// </summary>
        public PositionInfoView()
        {
            this.InitializeComponent();
            // Runs after InitializeComponent, so the window is already built when its corners are
            // set.
            SafeNativeMethods.SetRoundedCorners(this, NativeMethods.DWM_WINDOW_CORNER_PREFERENCE.DWMWCP_ROUND);
        }
        #endregion
    }
}
