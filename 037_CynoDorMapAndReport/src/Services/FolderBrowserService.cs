/*
 * Wraps the Ookii WPF folder browser behind IFolderBrowserService. Callers set the properties
 * first, and each ShowDialog call builds a fresh dialog from them. On a confirmed choice, the
 * picked folder is written back to SelectedPath, so a later call opens at that folder.
 */
using CynoDor.MapAndReport.Services.Contracts;
using System;

namespace CynoDor.MapAndReport.Services
{
    class FolderBrowserService : IFolderBrowserService
    {
        #region Constructor

        /// <summary>
        /// Defaults: the browse tree starts at the desktop and the new-folder button is hidden.
        /// </summary>
        public FolderBrowserService()
        {
            RootFolder = Environment.SpecialFolder.Desktop;
            ShowNewFolderButton = false;
        }

        #endregion

        #region Properties

        private string _description;
        public string Description
        {
            get
            {
                // Never returns null: an unset description reads as an empty string.
                return _description ?? string.Empty;
            }
            set
            {
                _description = value;
            }
        }

        public Environment.SpecialFolder RootFolder { get; set; }

        private string _selectedPath;
        public string SelectedPath
        {
            // Reads as an empty string when unset, so the dialog and callers never see null.
            get { return _selectedPath ?? string.Empty; }
            set { _selectedPath = value; }
        }

        public bool ShowNewFolderButton { get; set; }

        #endregion

        #region Methods

        public bool? ShowDialog()
        {
            var dialog = CreateDialog();
            bool? result = dialog.ShowDialog();
            // SelectedPath changes only on a confirmed choice; after a cancel it keeps its earlier
            // value.
            if (result == true)
            {
                SelectedPath = dialog.SelectedPath;
            }

            // Returns a plain true or false, never null: a cancel or a null result from the dialog
            // both give false.
            return result == true;
        }

        public bool? ShowDialog(System.Windows.Window owner)
        {
            var dialog = CreateDialog();
            bool? result = dialog.ShowDialog(owner);
            if (result == true)
            {
                SelectedPath = dialog.SelectedPath;
            }

            return result == true;
        }

        private Ookii.Dialogs.Wpf.FolderBrowserDialog CreateDialog()
        {
            // Each call copies the service's current settings into a new dialog, so changes made
            // between calls take effect.
            return new Ookii.Dialogs.Wpf.FolderBrowserDialog()
            {
                Description = Description,
                RootFolder = RootFolder,
                SelectedPath = SelectedPath,
                ShowNewFolderButton = ShowNewFolderButton,
            };
        }

        #endregion
    }
}
