using System.Linq;
using CynoDor.SharedUI.Services.Contracts;
using CynoDor.SharedUI.Windows.TaskDialog;

namespace CynoDor.SharedUI.Services
{
    /// <summary>
    /// Message boxes as task dialogs: the options give the buttons, the pressed button the result.
    /// </summary>
    public class MessageBoxService : IMessageBoxService
    {
        public MessageResult Show(string message, string title) => Show(message, title, MessageIcon.Information, MessageOptions.Okay);

        public MessageResult Show(string message, string title, MessageIcon icon) => Show(message, title, icon, MessageOptions.Okay);

        public MessageResult Show(string message, string title, MessageOptions option) => Show(message, title, MessageIcon.Information, option);

        public MessageResult Show(string message, string title, MessageIcon icon, MessageOptions option)
        {
            var buttons = GetButtons(option);
            var res = TaskDialog.Show(new TaskDialogOptions
            {
                Title = title,
                Content = message,
                MainIcon = GetIcon(icon),
                CustomButtons = buttons.Select(b => b.Item1).ToArray(),
                EmulationMode = true
            });
            return res.CustomButtonResult == null ? MessageResult.None : buttons[res.CustomButtonResult.Value].Item2;
        }

        internal static System.Tuple<string, MessageResult>[] GetButtons(MessageOptions option)
        {
            var ok = System.Tuple.Create("Ok", MessageResult.Okay);
            var cancel = System.Tuple.Create("Abbrechen", MessageResult.Cancel);
            var yes = System.Tuple.Create("Ja", MessageResult.Yes);
            var no = System.Tuple.Create("Nein", MessageResult.No);
            switch (option)
            {
                case MessageOptions.Cancel: return new[] { cancel };
                case MessageOptions.OkayCancel: return new[] { ok, cancel };
                case MessageOptions.YesNo: return new[] { yes, no };
                case MessageOptions.YesNoCancel: return new[] { yes, no, cancel };
                case MessageOptions.ContinueClose: return new[] { System.Tuple.Create("Fortsetzen", MessageResult.Continue), System.Tuple.Create("Schließen", MessageResult.Close) };
                default: return new[] { ok };
            }
        }

        internal static TaskDialogIcon GetIcon(MessageIcon icon)
        {
            switch (icon)
            {
                case MessageIcon.Question: return TaskDialogIcon.Question;
                case MessageIcon.Information: return TaskDialogIcon.Information;
                case MessageIcon.Warning: return TaskDialogIcon.Warning;
                case MessageIcon.Error: return TaskDialogIcon.Error;
                default: return TaskDialogIcon.None;
            }
        }
    }
}
