using System;
using System.Windows;
using System.Windows.Interop;
using CynoDor.SharedUI.Services.Contracts;

namespace CynoDor.SharedUI.Services
{
    /// <summary>
    /// Folder choice through the framework's folder dialog; SelectedPath holds the choice afterwards.
    /// </summary>
    public class FolderBrowserService : IFolderBrowserService
    {
        public string Description { get; set; }

        public Environment.SpecialFolder RootFolder { get; set; } = Environment.SpecialFolder.Desktop;

        public string SelectedPath { get; set; }

        public bool ShowNewFolderButton { get; set; } = true;

        public bool? ShowDialog() => ShowDialog(null);

        public bool? ShowDialog(Window owner)
        {
            using (var dialog = new System.Windows.Forms.FolderBrowserDialog
            {
                Description = Description ?? string.Empty,
                RootFolder = RootFolder,
                SelectedPath = SelectedPath ?? string.Empty,
                ShowNewFolderButton = ShowNewFolderButton
            })
            {
                var result = owner == null
                    ? dialog.ShowDialog()
                    : dialog.ShowDialog(new Win32Owner(new WindowInteropHelper(owner).Handle));
                if (result != System.Windows.Forms.DialogResult.OK) return false;
                SelectedPath = dialog.SelectedPath;
                return true;
            }
        }

        private class Win32Owner : System.Windows.Forms.IWin32Window
        {
            public Win32Owner(IntPtr handle) { Handle = handle; }

            public IntPtr Handle { get; }
        }
    }
}
