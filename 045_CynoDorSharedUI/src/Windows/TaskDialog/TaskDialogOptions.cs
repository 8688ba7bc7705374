using System;
using System.Windows;

namespace CynoDor.SharedUI.Windows.TaskDialog
{
    /// <summary>
    /// Icon of a task dialog. Ausrufezeichen is another name for Warning; ErrorMsg, FatalError and
    /// IconHand are other names for Error.
    /// </summary>
    public enum TaskDialogIcon
    {
        None,
        Information,
        Question,
        Warning,
        Error,
        ShieldBlueBar,
        Ausrufezeichen = Warning,
        ErrorMsg = Error,
        FatalError = Error,
        IconHand = Error
    }

    /// <summary>
    /// Button sets of a task dialog (VB callers write OkCancel: VB ignores the case).
    /// </summary>
    public enum TaskDialogButtons
    {
        None,
        OK,
        OKCancel,
        YesNo,
        YesNoCancel,
        RetryCancel,
        Close,
        Yes,
        No
    }

    /// <summary>
    /// What a task dialog shows: text, buttons (common, custom or command links), a verification
    /// check box, the icon and the owner.
    /// </summary>
    public class TaskDialogOptions
    {
        public string Title { get; set; }

        public string Content { get; set; }

        public TaskDialogIcon MainIcon { get; set; }

        public TaskDialogButtons CommonButtons { get; set; }

        public string[] CustomButtons { get; set; }

        public string[] CommandButtons { get; set; }

        public string VerificationText { get; set; }

        public bool VerificationByDefault { get; set; }

        public Window Owner { get; set; }

        public IntPtr OwnerHwnd { get; set; }

        /// <summary>
        /// Draw the dialog as a WPF window instead of the Windows task dialog (the stand-in always does).
        /// </summary>
        public bool EmulationMode { get; set; }
    }

    /// <summary>
    /// The button pressed: Result for a common button, the index of a custom or command button,
    /// and the state of the verification check box (null when there was none).
    /// </summary>
    public class TaskDialogResult
    {
        public MessageBoxResult Result { get; set; } = MessageBoxResult.None;

        public int? CustomButtonResult { get; set; }

        public int? CommandButtonResult { get; set; }

        public bool? VerificationChecked { get; set; }
    }
}
