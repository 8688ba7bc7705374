using System.Windows;

namespace CynoDor.MapAndReport.Services.Contracts
{
    internal interface IOpenFileService : IService
    {
        bool? ShowDialog();
        bool? ShowDialog(Window owner);
        /// <summary>
        /// Read-only for callers; ShowDialog fills it after the dialog closes.
        /// </summary>
        string FileName { get; }
        string Filter { get; set; }
        string InitialDirectory { get; set; }
        /// <summary>
        /// Ruft die Standarderweiterung ab, die von dem Dateidialogfeld verwendet wird, um Dateinamen ohne Erweiterungen automatisch einzufügen.
        /// </summary>
        string DefaultExt { get; set; }
    }
}
