/*
 * A WPF TextBox that takes a command button from its template and holds a CommandStatus that moves
 * between NotStarted and Complete. Clicking the button completes the status when there is text, or
 * clears the text and resets the status if it was already Complete. Pressing Return completes it
 * when CommandOnEnter is set, and any text change resets the status to NotStarted.
 * CommandButtonVisible and CommandButtonIconSource are only stored; nothing in this class reads
 * them.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace CynoDor.Gis.MapInfo64.Ribbon.Controls
{
    public class CommandBox : TextBox
    {
        /// <summary>
        /// Defaults to NotStarted; this class never sets InProgress.
        /// </summary>
        public static readonly DependencyProperty CommandStatusProperty = DependencyProperty.Register(
            "CommandStatus",
            typeof(CommandStatusEnum),
            typeof(CommandBox),
            new FrameworkPropertyMetadata(CommandStatusEnum.NotStarted));

        public static readonly DependencyProperty CommandButtonVisibleProperty = DependencyProperty.Register(
            "CommandButtonVisible",
            typeof(bool),
            typeof(CommandBox),
            new FrameworkPropertyMetadata(true));

        public static readonly DependencyProperty CommandOnEnterProperty = DependencyProperty.Register(
            "CommandOnEnter",
            typeof(bool),
            typeof(CommandBox),
            new FrameworkPropertyMetadata(true));

        public static readonly DependencyProperty CommandButtonIconSourceProperty = DependencyProperty.Register(
            "CommandButtonIconSource", typeof(System.Windows.Media.ImageSource),
            typeof(CommandBox), new FrameworkPropertyMetadata(null));

        public CommandBox()
        {
            KeyUp += OnKeyUp;
            TextChanged += OnTextChanged;
        }

        private Button CommandButton { get; set; }

        private bool HasContent => !string.IsNullOrEmpty(Text);

        public CommandStatusEnum CommandStatus
        {
            get => (CommandStatusEnum)GetValue(CommandStatusProperty);
            set => SetValue(CommandStatusProperty, value);
        }

        public bool CommandButtonVisible
        {
            // Convert.ToBoolean unboxes the stored value, which defaults to true per the metadata.
            get => Convert.ToBoolean(GetValue(CommandButtonVisibleProperty));
            set => SetValue(CommandButtonVisibleProperty, value);
        }

        public bool CommandOnEnter
        {
            get => Convert.ToBoolean(GetValue(CommandOnEnterProperty));
            set => SetValue(CommandOnEnterProperty, value);
        }

        public System.Windows.Media.ImageSource CommandButtonIconSource
        {
            get => (System.Windows.Media.ImageSource)GetValue(CommandButtonIconSourceProperty);
            set => SetValue(CommandButtonIconSourceProperty, value);
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // The template part named "CommandTextBox" must be a Button; otherwise no click
            // handler is attached and only Return can complete.
            CommandButton = GetTemplateChild("CommandTextBox") as Button;
            if (CommandButton != null)
                CommandButton.Click += (i, j) => Execute();
        }

        private void Execute()
        {
            if (!HasContent)
                return;
            // InProgress matches no case and leaves the status as it is.
            switch (CommandStatus)
            {
                case CommandStatusEnum.NotStarted:
                    CommandStatus = CommandStatusEnum.Complete;
                    break;
                case CommandStatusEnum.Complete:
                    // Clearing Text raises TextChanged, which already sets NotStarted; the next
                    // assignment repeats that.
                    Text = "";
                    CommandStatus = CommandStatusEnum.NotStarted;
                    break;
            }
        }

        private void DoExecute()
        {
            // Unlike Execute, Return completes even with empty text and never clears it.
            CommandStatus = CommandStatusEnum.Complete;
        }

        private void OnKeyUp(object sender, KeyEventArgs e)
        {
            // Any exception thrown while handling Return is swallowed here.
            try
            {
                if (CommandOnEnter && e.Key == Key.Return)
                    DoExecute();
            }
            catch (Exception)
            {
                // ignored
            }
        }

        private void OnTextChanged(object sender, TextChangedEventArgs e)
        {
            // Every change of Text, typed or set in code, resets the status, so a completed
            // command becomes NotStarted as soon as the text is edited.
            CommandStatus = CommandStatusEnum.NotStarted;
        }

        public enum CommandStatusEnum
        {
            NotStarted,
            InProgress,
            Complete
        }
    }
}
