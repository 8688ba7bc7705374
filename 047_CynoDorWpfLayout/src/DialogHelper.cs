using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Interop;

namespace CynoDor.Wpf.Layout
{
    /// <summary>
    /// Attached properties that show or hide the minimize, maximize and help buttons in a window's
    /// title bar. Set before the window has a handle, they are applied once it gets one.
    /// </summary>
    public static class DialogHelper
    {
        private const int GWL_STYLE = -16;
        private const int GWL_EXSTYLE = -20;
        private const int WS_MAXIMIZEBOX = 0x10000;
        private const int WS_MINIMIZEBOX = 0x20000;
        private const int WS_EX_CONTEXTHELP = 0x400;

        [DllImport("user32.dll")]
        private static extern int GetWindowLong(IntPtr hWnd, int nIndex);

        [DllImport("user32.dll")]
        private static extern int SetWindowLong(IntPtr hWnd, int nIndex, int dwNewLong);

        public static readonly DependencyProperty ShowMinimizeButtonProperty = DependencyProperty.RegisterAttached(
            "ShowMinimizeButton", typeof(bool), typeof(DialogHelper), new PropertyMetadata(true, OnButtonPropertyChanged));

        public static readonly DependencyProperty ShowMaximizeButtonProperty = DependencyProperty.RegisterAttached(
            "ShowMaximizeButton", typeof(bool), typeof(DialogHelper), new PropertyMetadata(true, OnButtonPropertyChanged));

        public static readonly DependencyProperty ShowHelpButtonProperty = DependencyProperty.RegisterAttached(
            "ShowHelpButton", typeof(bool), typeof(DialogHelper), new PropertyMetadata(false, OnButtonPropertyChanged));

        public static bool GetShowMinimizeButton(Window window) { return (bool)window.GetValue(ShowMinimizeButtonProperty); }
        public static void SetShowMinimizeButton(Window window, bool value) { window.SetValue(ShowMinimizeButtonProperty, value); }
        public static bool GetShowMaximizeButton(Window window) { return (bool)window.GetValue(ShowMaximizeButtonProperty); }
        public static void SetShowMaximizeButton(Window window, bool value) { window.SetValue(ShowMaximizeButtonProperty, value); }
        public static bool GetShowHelpButton(Window window) { return (bool)window.GetValue(ShowHelpButtonProperty); }
        public static void SetShowHelpButton(Window window, bool value) { window.SetValue(ShowHelpButtonProperty, value); }

        private static void OnButtonPropertyChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            Window window = sender as Window;
            if (window == null)
            {
                return;
            }
            if (new WindowInteropHelper(window).Handle == IntPtr.Zero)
            {
                window.SourceInitialized -= OnSourceInitialized;
                window.SourceInitialized += OnSourceInitialized;
            }
            else
            {
                ApplyButtons(window);
            }
        }

        private static void OnSourceInitialized(object sender, EventArgs e)
        {
            ApplyButtons((Window)sender);
        }

        private static void ApplyButtons(Window window)
        {
            IntPtr handle = new WindowInteropHelper(window).Handle;
            int style = GetWindowLong(handle, GWL_STYLE);
            style = GetShowMinimizeButton(window) ? style | WS_MINIMIZEBOX : style & ~WS_MINIMIZEBOX;
            style = GetShowMaximizeButton(window) ? style | WS_MAXIMIZEBOX : style & ~WS_MAXIMIZEBOX;
            SetWindowLong(handle, GWL_STYLE, style);
            int exStyle = GetWindowLong(handle, GWL_EXSTYLE);
            exStyle = GetShowHelpButton(window) ? exStyle | WS_EX_CONTEXTHELP : exStyle & ~WS_EX_CONTEXTHELP;
            SetWindowLong(handle, GWL_EXSTYLE, exStyle);
        }
    }
}
