using System;
using System.Windows;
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
            // the same folder dialog 037's service opens
            var dialog = new Ookii.Dialogs.Wpf.FolderBrowserDialog
            {
                Description = Description ?? string.Empty,
                RootFolder = RootFolder,
                SelectedPath = SelectedPath,
                ShowNewFolderButton = ShowNewFolderButton
            };
            if (dialog.ShowDialog(owner) != true) return false;
            SelectedPath = dialog.SelectedPath;
            return true;
        }
    }
}
