// Stand-in for MahApps.Metro.Controls.Dialogs: 045's BaseViewModel imports the namespace; no file calls a dialog, so it holds only the dialog result.
namespace MahApps.Metro.Controls.Dialogs
{
    public enum MessageDialogResult
    {
        Canceled = -1,
        Negative = 0,
        Affirmative = 1
    }
}
