using System.Windows;
using Microsoft.Win32;
using SharedUIContracts = CynoDor.SharedUI.Services.Contracts;

namespace CynoDor.ProjectX.Services
{
    /// <summary>
    /// The message box of CynoDor.SharedUI (TaskDialog) behind this add-in's IMessageBoxService
    /// </summary>
    internal class MessageBoxService : IMessageBoxService
    {
        private readonly SharedUIContracts.IMessageBoxService _messageBox = new CynoDor.SharedUI.Services.MessageBoxService();

        public MessageResult Show(string message, string title) => Show(message, title, MessageIcon.Information, MessageOptions.Okay);

        public MessageResult Show(string message, string title, MessageIcon icon) => Show(message, title, icon, MessageOptions.Okay);

        public MessageResult Show(string message, string title, MessageOptions option) => Show(message, title, MessageIcon.Information, option);

        public MessageResult Show(string message, string title, MessageIcon icon, MessageOptions option)
        {
            return (MessageResult)_messageBox.Show(message, title, (SharedUIContracts.MessageIcon)icon, (SharedUIContracts.MessageOptions)option);
        }
    }

    /// <summary>
    /// File open dialog (Microsoft.Win32.OpenFileDialog)
    /// </summary>
    internal class OpenFileService : IOpenFileService
    {
        public string OpenedFile { get; private set; }
        public string Filter { get; set; }
        public string InitialDirectory { get; set; }
        public string DefaultExt { get; set; }

        public bool? ShowDialog() => ShowDialog(null);

        public bool? ShowDialog(Window owner)
        {
            var dialog = new OpenFileDialog { Filter = Filter, InitialDirectory = InitialDirectory, DefaultExt = DefaultExt };
            var result = dialog.ShowDialog(owner);
            if (result == true)
                OpenedFile = dialog.FileName;
            return result;
        }
    }

    /// <summary>
    /// File save dialog (Microsoft.Win32.SaveFileDialog)
    /// </summary>
    internal class SaveFileService : ISaveFileService
    {
        public string FileName { get; set; }
        public string Filter { get; set; }
        public string InitialDirectory { get; set; }
        public string DefaultExt { get; set; }

        public bool? ShowDialog() => ShowDialog(null);

        public bool? ShowDialog(Window owner)
        {
            var dialog = new SaveFileDialog { FileName = FileName, Filter = Filter, InitialDirectory = InitialDirectory, DefaultExt = DefaultExt };
            var result = dialog.ShowDialog(owner);
            if (result == true)
                FileName = dialog.FileName;
            return result;
        }
    }
}
