using System;
using CynoDor.SharedUI.Services;

namespace CynoDor.SharedUI.Services.Contracts
{
    public interface IMessageBoxService : IService
    {
        MessageResult Show(string message, string title);

        MessageResult Show(string message, string title, MessageIcon icon);

        MessageResult Show(string message, string title, MessageOptions option);

        MessageResult Show(string message, string title, MessageIcon icon, MessageOptions option);
    }

    public enum MessageIcon
    {
        None,
        Question,
        Information,
        Warning,
        Error,
    }

    public enum MessageOptions
    {
        None,
        Okay,
        Cancel,
        OkayCancel,
        YesNo,
        YesNoCancel,
        ContinueClose
    }

    public enum MessageResult
    {
        None,
        Okay,
        Yes,
        No,
        Cancel,
        Continue,
        Close
    }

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
