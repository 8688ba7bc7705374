/*
 * A Metro-styled window that loads its XAML layout, then requests rounded window corners.
 */
using CynoDor.SharedUI.Windows.TaskDialog;
using MahApps.Metro.Controls;

namespace CynoDor.GeoTracker.Views
{
    public partial class TrackingSettingsView : MetroWindow
    {
        public TrackingSettingsView()
        {
            InitializeComponent();
            // The corner request comes after InitializeComponent has built the window from its
            // XAML.
            SafeNativeMethods.SetRoundedCorners(this, NativeMethods.DWM_WINDOW_CORNER_PREFERENCE.DWMWCP_ROUND);
        }
    }
}
