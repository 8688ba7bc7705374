using System;
using System.Drawing;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media.Imaging;

namespace CynoDor.SharedUI.Windows.TaskDialog
{
    /// <summary>
    /// Shows a task dialog as a WPF window: icon and text, command-link buttons one below the other,
    /// custom or common buttons in a row, and the verification check box.
    /// </summary>
    public static class TaskDialog
    {
        public static TaskDialogResult Show(TaskDialogOptions options)
        {
            var result = new TaskDialogResult();
            var window = new Window
            {
                Title = options.Title ?? string.Empty,
                SizeToContent = SizeToContent.WidthAndHeight,
                ResizeMode = ResizeMode.NoResize,
                ShowInTaskbar = false,
                MinWidth = 320,
                MaxWidth = 640,
                WindowStartupLocation = WindowStartupLocation.CenterOwner
            };
            if (options.Owner != null)
                window.Owner = options.Owner;
            else if (options.OwnerHwnd != IntPtr.Zero)
                new WindowInteropHelper(window).Owner = options.OwnerHwnd;

            var panel = new StackPanel { Margin = new Thickness(12) };
            var header = new DockPanel();
            var icon = GetIcon(options.MainIcon);
            if (icon != null)
                header.Children.Add(new System.Windows.Controls.Image
                {
                    Source = Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions()),
                    Width = 32, Height = 32, Margin = new Thickness(0, 0, 12, 0), VerticalAlignment = VerticalAlignment.Top
                });
            header.Children.Add(new TextBlock { Text = options.Content ?? string.Empty, TextWrapping = TextWrapping.Wrap });
            panel.Children.Add(header);

            var commands = options.CommandButtons ?? new string[0];
            for (int i = 0; i < commands.Length; i++)
            {
                if (string.IsNullOrEmpty(commands[i])) continue;
                int index = i;
                var button = new Button { Content = commands[i], Margin = new Thickness(0, 8, 0, 0), HorizontalContentAlignment = HorizontalAlignment.Left, Padding = new Thickness(8, 4, 8, 4) };
                button.Click += (s, e) => { result.CommandButtonResult = index; window.DialogResult = true; };
                panel.Children.Add(button);
            }

            CheckBox verification = null;
            if (!string.IsNullOrEmpty(options.VerificationText))
            {
                verification = new CheckBox { Content = options.VerificationText, IsChecked = options.VerificationByDefault, Margin = new Thickness(0, 12, 0, 0) };
                panel.Children.Add(verification);
            }

            var buttons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 12, 0, 0) };
            if (options.CustomButtons != null && options.CustomButtons.Any())
            {
                for (int i = 0; i < options.CustomButtons.Length; i++)
                {
                    int index = i;
                    AddButton(buttons, options.CustomButtons[i], i == 0, () => result.CustomButtonResult = index, window);
                }
            }
            else if (!commands.Any(c => !string.IsNullOrEmpty(c)))
            {
                foreach (var common in GetCommonButtons(options.CommonButtons))
                    AddButton(buttons, common.Item1, buttons.Children.Count == 0, () => result.Result = common.Item2, window);
            }
            panel.Children.Add(buttons);
            window.Content = panel;

            window.ShowDialog();
            if (verification != null)
                result.VerificationChecked = verification.IsChecked == true;
            return result;
        }

        private static void AddButton(Panel buttons, string text, bool isDefault, Action choose, Window window)
        {
            var button = new Button { Content = text, MinWidth = 80, Margin = new Thickness(8, 0, 0, 0), IsDefault = isDefault };
            button.Click += (s, e) => { choose(); window.DialogResult = true; };
            buttons.Children.Add(button);
        }

        /// <summary>
        /// Captions and results of the common buttons; no choice given shows OK.
        /// </summary>
        private static Tuple<string, MessageBoxResult>[] GetCommonButtons(TaskDialogButtons buttons)
        {
            var ok = Tuple.Create("Ok", MessageBoxResult.OK);
            var cancel = Tuple.Create("Abbrechen", MessageBoxResult.Cancel);
            var yes = Tuple.Create("Ja", MessageBoxResult.Yes);
            var no = Tuple.Create("Nein", MessageBoxResult.No);
            switch (buttons)
            {
                case TaskDialogButtons.OKCancel: return new[] { ok, cancel };
                case TaskDialogButtons.YesNo: return new[] { yes, no };
                case TaskDialogButtons.YesNoCancel: return new[] { yes, no, cancel };
                case TaskDialogButtons.RetryCancel: return new[] { Tuple.Create("Wiederholen", MessageBoxResult.OK), cancel };
                case TaskDialogButtons.Close: return new[] { Tuple.Create("Schließen", MessageBoxResult.OK) };
                case TaskDialogButtons.Yes: return new[] { yes };
                case TaskDialogButtons.No: return new[] { no };
                default: return new[] { ok };
            }
        }

        private static Icon GetIcon(TaskDialogIcon icon)
        {
            switch (icon)
            {
                case TaskDialogIcon.Information: return SystemIcons.Information;
                case TaskDialogIcon.Question: return SystemIcons.Question;
                case TaskDialogIcon.Warning: return SystemIcons.Warning;
                case TaskDialogIcon.Error: return SystemIcons.Error;
                case TaskDialogIcon.ShieldBlueBar: return SystemIcons.Shield;
                default: return null;
            }
        }
    }
}
