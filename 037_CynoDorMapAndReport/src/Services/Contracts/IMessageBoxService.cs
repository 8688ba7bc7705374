using System.Media;

namespace CynoDor.MapAndReport.Services.Contracts
{
    /// <summary>
    /// Lets callers show messages through application enums instead of the WPF MessageBox types.
    /// </summary>
    internal interface IMessageBoxService : IService
    {
        MessageResult Show(string message, string title);
        MessageResult Show(string message, string title, MessageIcon icon);
        MessageResult Show(string message, string title, MessageOptions option);
        /// <summary>
        /// Zeigt ein neues Dialogfenster an
        /// </summary>
        /// <param name="message">Bestimmt die Mitteilung, die angezeigt wird.</param>
        /// <param name="title">Bestimmt den Text, der in der Titelleiste angezeigt wird.</param>
        /// <param name="icon">Bestimmt welches Symbol angezeigt wird</param>
        /// <param name="option">Bestimmt, welche Schaltflächen angezeigt werden.</param>
        MessageResult Show(string message, string title, MessageIcon icon, MessageOptions option);
    }

    /// <summary>
    /// None shows the box without an icon.
    /// </summary>
    internal enum MessageIcon
    {
        None,
        Question,
        Information,
        Warning,
        Error,
    }

    /// <summary>
    /// MessageBoxService shows only an OK button for None, Cancel and ContinueClose.
    /// </summary>
    internal enum MessageOptions
    {
        None,
        Okay,
        Cancel,
        OkayCancel,
        YesNo,
        YesNoCancel,
        ContinueClose
    }

    /// <summary>
    /// Continue and Close are never returned by MessageBoxService.
    /// </summary>
    internal enum MessageResult
    {
        None,
        Okay,
        Yes,
        No,
        Cancel,
        Continue,
        Close
    }
}
