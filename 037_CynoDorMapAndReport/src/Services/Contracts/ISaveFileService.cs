using System.Windows;

namespace CynoDor.MapAndReport.Services.Contracts
{
    internal interface ISaveFileService : IService
    {
        bool? ShowDialog();
        bool? ShowDialog(Window owner);
        /// <summary>
        /// Writable so a caller can suggest a file name before the dialog opens.
        /// </summary>
        string FileName { get; set; }
        string Filter { get; set; }
        string InitialDirectory { get; set; }
        /// <summary>
        /// Ruft die Standarderweiterung ab, die von dem Dateidialogfeld verwendet wird, um Dateinamen ohne Erweiterungen automatisch einzufügen.
        /// </summary>
        string DefaultExt { get; set; }
    }
}
