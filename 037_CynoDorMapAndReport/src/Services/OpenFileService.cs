/*
 * Shows the standard Win32 open-file dialog for IOpenFileService. Callers set Title, Filter,
 * InitialDirectory and DefaultExt, and then call ShowDialog. Those settings last for one call only
 * and are cleared once the dialog closes. The chosen name is read from FileName afterwards.
 */
using CynoDor.MapAndReport.Services.Contracts;
using Microsoft.Win32;
using System.Windows;
using System.IO;

namespace CynoDor.MapAndReport.Services
{
    class OpenFileService : IOpenFileService
    {
        public bool? ShowDialog()
        {
            // Without an explicit owner, the application's main window owns the dialog.
            return this.ShowDialog(Application.Current.MainWindow);
        }

        public bool? ShowDialog(Window owner)
        {
            // Clears any earlier result so FileName never shows a name from a previous call.
            this.FileName = null;
            OpenFileDialog dialog = new OpenFileDialog();

            if (!string.IsNullOrEmpty(Title))
                dialog.Title = this.Title;
            if (!string.IsNullOrEmpty(Filter))
                dialog.Filter = this.Filter;

            // A start folder is used only if its drive root exists; for example, "X:\Data" on a
            // machine without an X: drive is ignored.
            if (!string.IsNullOrEmpty(this.InitialDirectory) && DriveExists(this.InitialDirectory))
                dialog.InitialDirectory = this.InitialDirectory;

            if (!string.IsNullOrEmpty(this.DefaultExt))
                dialog.DefaultExt = this.DefaultExt;

            dialog.RestoreDirectory = true;

            bool? result = dialog.ShowDialog(owner);
            // FileName is copied whatever the result, so callers should check the returned value
            // first.
            this.FileName = dialog.FileName;
            this.Title = null;
            this.Filter = null;
            this.InitialDirectory = null;
            this.DefaultExt = null;

            return result;
        }

        public string FileName { get; private set; }
        public string Title { get; set; }
        public string Filter { get; set; }
        public string InitialDirectory { get; set; }
        public string DefaultExt { get; set; }

        private bool DriveExists(string path)
        {
            // Path.GetPathRoot can return null, for example for a null path; the empty string then
            // makes Directory.Exists return false.
            return Directory.Exists(Path.GetPathRoot(path) ?? "");
        }
    }
}
