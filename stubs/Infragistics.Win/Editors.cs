// Stand-in for the namespace Infragistics.Win.UltraWinEditors (Infragistics NetAdvantage for WinForms): text and combo
// editors built on WinForms' TextBox and ComboBox; only the members the CynoDor parts use.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraTextEditor : System.Windows.Forms.TextBox, ISupportInitialize
    {
        // the record card (025/027)
        public bool ShowOverflowIndicator { get; set; }
        // the record card (025/027)
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public object Value { get => Text; set => Text = Convert.ToString(value); }
        public void CloseEditorButtonDropDowns() { foreach (var b in ButtonsRight) (b as DropDownEditorButton)?.CloseUp(); }
        private Appearance _appearance = new Appearance();

        public UltraTextEditor() { _appearance.Changed += AppearanceChanged; }

        public Appearance Appearance
        {
            get => _appearance;
            set
            {
                _appearance.Changed -= AppearanceChanged;
                _appearance = value ?? new Appearance();
                _appearance.Changed += AppearanceChanged;
                AppearanceChanged(this, EventArgs.Empty);
            }
        }

        private void AppearanceChanged(object sender, EventArgs e)
        {
            switch (_appearance.TextHAlign)
            {
                case HAlign.Center: TextAlign = HorizontalAlignment.Center; break;
                case HAlign.Right: TextAlign = HorizontalAlignment.Right; break;
                default: TextAlign = HorizontalAlignment.Left; break;
            }
            if (!_appearance.ForeColor.IsEmpty) ForeColor = _appearance.ForeColor;
        }

        /// <summary>Raised when the user leaves the editor after editing in it.</summary>
        public event EventHandler AfterExitEditMode;

        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
            AfterExitEditMode?.Invoke(this, EventArgs.Empty);
        }

        public void BeginInit() { }
        public void EndInit() { }

        // The record card (025/027): editor buttons beside the text, their events, the check before leaving the editor.
        public EditorButtonsCollection ButtonsRight { get; } = new EditorButtonsCollection();
        public EditorButtonsCollection ButtonsLeft { get; } = new EditorButtonsCollection();
        public event EventHandler<EditorButtonEventArgs> EditorButtonClick;
        public event EventHandler<BeforeEditorButtonDropDownEventArgs> BeforeEditorButtonDropDown;
        public event EventHandler<BeforeExitEditModeEventArgs> BeforeExitEditMode;

        /// <summary>Presses the editor button: a drop-down button drops its control down, any button raises EditorButtonClick.</summary>
        public void PerformButtonClick(EditorButtonBase button)
        {
            if (button is DropDownEditorButton dd)
            {
                var args = new BeforeEditorButtonDropDownEventArgs(dd, this);
                BeforeEditorButtonDropDown?.Invoke(this, args);
                if (!args.Cancel) dd.DropDown();
            }
            EditorButtonClick?.Invoke(this, new EditorButtonEventArgs(button, this));
        }

        protected override void OnValidating(CancelEventArgs e)
        {
            var args = new BeforeExitEditModeEventArgs(false, false);
            BeforeExitEditMode?.Invoke(this, args);
            e.Cancel = args.Cancel;
            base.OnValidating(e);
        }
    }

    public class UltraComboEditor : System.Windows.Forms.ComboBox, ISupportInitialize
    {
        // the record card (025/027)
        public bool ReadOnly { get => !Enabled; set => Enabled = !value; }
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance ItemAppearance { get; set; } = new Appearance();
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public ButtonDisplayStyle DropDownButtonDisplayStyle { get; set; }
        public object Editor => this;
        /// <summary>Completes typed text from the list.</summary>
        public bool AutoComplete
        {
            get => AutoCompleteMode != AutoCompleteMode.None;
            set
            {
                AutoCompleteMode = value ? AutoCompleteMode.SuggestAppend : AutoCompleteMode.None;
                AutoCompleteSource = value ? AutoCompleteSource.ListItems : AutoCompleteSource.None;
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
