/*
 * Offers a save-file dialog through ISaveFileService. Callers set the properties, including an
 * optional suggested FileName, then call ShowDialog and read FileName. Only properties that are
 * non-empty are copied onto the dialog, so anything left empty keeps the dialog's own default.
 */
using CynoDor.MapAndReport.Services.Contracts;
using Ookii.Dialogs.Wpf;
using System.Windows;

namespace CynoDor.MapAndReport.Services
{
    /// <summary>
    /// Uses Ookii's save dialog; the other four properties are set to null once the dialog closes,
    /// and FileName holds the chosen path when the user confirms, otherwise null.
    /// </summary>
    class SaveFileService : ISaveFileService
    {
        public bool? ShowDialog()
        {
            // Without an explicit owner, the application's main window owns the dialog.
            return this.ShowDialog(Application.Current.MainWindow);
        }

        public bool? ShowDialog(Window owner)
        {
            SaveFileDialog dialog = new SaveFileDialog();

            if (!string.IsNullOrEmpty(Title))
                dialog.Title = this.Title;
            if (!string.IsNullOrEmpty(Filter))
                dialog.Filter = this.Filter;
            // The start folder is passed on without checking that its drive exists.
            if (!string.IsNullOrEmpty(this.InitialDirectory))
                dialog.InitialDirectory = this.InitialDirectory;
            if (!string.IsNullOrEmpty(this.DefaultExt))
                dialog.DefaultExt = this.DefaultExt;
            // A name kept from the last confirmed save pre-fills the dialog. After a cancel, the
            // next call starts with no suggested name.
            if (!string.IsNullOrEmpty(this.FileName))
                dialog.FileName = this.FileName;

            bool? result = dialog.ShowDialog(owner);
            this.Title = null;
            this.Filter = null;
            this.InitialDirectory = null;
            this.DefaultExt = null;
            // This is set after the other resets, so a failed or cancelled dialog leaves no stale
            // path behind.
            this.FileName = result == true ? dialog.FileName : null;

            return result;
        }

        public string FileName { get; set; }
        public string Title { get; set; }
        public string Filter { get; set; }
        public string InitialDirectory { get; set; }
        public string DefaultExt { get; set; }
    }
}
