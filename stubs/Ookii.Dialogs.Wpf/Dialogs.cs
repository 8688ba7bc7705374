// Stand-in for Ookii.Dialogs.Wpf's SaveFileDialog and FolderBrowserDialog: the framework's own
// WPF save dialog and WinForms folder dialog behind the same properties.
using System;
using System.Windows;
using System.Windows.Interop;

namespace Ookii.Dialogs.Wpf
{
    public class SaveFileDialog
    {
        public string Title { get; set; }
        public string Filter { get; set; }
        public string InitialDirectory { get; set; }
        public string DefaultExt { get; set; }
        public string FileName { get; set; }

        public bool? ShowDialog(Window owner)
        {
            var dialog = new Microsoft.Win32.SaveFileDialog
            {
                Title = Title, Filter = Filter ?? string.Empty, InitialDirectory = InitialDirectory, DefaultExt = DefaultExt, FileName = FileName ?? string.Empty
            };
            var result = owner == null ? dialog.ShowDialog() : dialog.ShowDialog(owner);
            FileName = dialog.FileName;
            return result;
        }
    }

    public class FolderBrowserDialog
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
                Description = Description, RootFolder = RootFolder, SelectedPath = SelectedPath ?? string.Empty, ShowNewFolderButton = ShowNewFolderButton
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
