/*
 * Defines a folder-picker contract: callers set the description, root folder, start path and
 * new-folder button, then call ShowDialog, optionally with an owner window.
 */
using System;

namespace CynoDor.MapAndReport.Services.Contracts
{
    public interface IFolderBrowserService : IService
    {
        string Description { get; set; }

        Environment.SpecialFolder RootFolder { get; set; }

        string SelectedPath { get; set; }

        bool ShowNewFolderButton { get; set; }

        bool? ShowDialog();

        bool? ShowDialog(System.Windows.Window owner);
    }
}
