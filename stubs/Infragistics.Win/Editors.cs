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
        public object Value { get => Text; set => Text = Convert.ToString(value); }
        public string CurrentEditText => Text;
        public bool ShowOverflowIndicator { get; set; }
        private Appearance _appearance = new Appearance();

        public UltraTextEditor()
        {
            _appearance.Changed += AppearanceChanged;
            ButtonsRight = new EditorButtonsCollection(this, ButtonClicked);
        }

        public EditorButtonsCollection ButtonsRight { get; }
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public IUIElementCreationFilter CreationFilter { get; set; }
        public event EventHandler<EditorButtonEventArgs> EditorButtonClick;
        public event EventHandler<BeforeEditorButtonDropDownEventArgs> BeforeEditorButtonDropDown;
        /// <summary>Raised before the editor is left (Cancel keeps the focus).</summary>
        public event EventHandler<BeforeExitEditModeEventArgs> BeforeExitEditMode;

        public void CloseEditorButtonDropDowns() => ButtonsRight.CloseDropDowns();

        private void ButtonClicked(EditorButtonBase button) => EditorButtonHelper.Click(this, button, EditorButtonClick, BeforeEditorButtonDropDown);

        protected override void OnValidating(CancelEventArgs e)
        {
            var args = new BeforeExitEditModeEventArgs();
            BeforeExitEditMode?.Invoke(this, args);
            e.Cancel = args.Cancel;
            base.OnValidating(e);
        }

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
    }

    internal static class EditorButtonHelper
    {
        /// <summary>A drop-down button opens its control unless BeforeEditorButtonDropDown cancels; any other raises EditorButtonClick.</summary>
        internal static void Click(Control editor, EditorButtonBase button, EventHandler<EditorButtonEventArgs> click, EventHandler<BeforeEditorButtonDropDownEventArgs> beforeDropDown)
        {
            if (button is DropDownEditorButton dd)
            {
                if (dd.IsDroppedDown) { dd.CloseUp(); return; }
                var e = new BeforeEditorButtonDropDownEventArgs(dd, editor);
                beforeDropDown?.Invoke(editor, e);
                if (!e.Cancel) dd.DropDown();
            }
            else click?.Invoke(editor, new EditorButtonEventArgs(button, editor));
        }
    }

    public class UltraComboEditor : System.Windows.Forms.ComboBox, ISupportInitialize
    {
        // the record card (025/027)
        public object Editor => this;
        public UltraComboEditor() { ButtonsRight = new EditorButtonsCollection(this, b => EditorButtonHelper.Click(this, b, EditorButtonClick, BeforeEditorButtonDropDown)); }

        public EditorButtonsCollection ButtonsRight { get; }
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public ButtonDisplayStyle DropDownButtonDisplayStyle { get; set; }
        public IUIElementCreationFilter CreationFilter { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance ItemAppearance { get; set; } = new Appearance();
        public bool ReadOnly { get => !Enabled; set => Enabled = !value; }
        /// <summary>The chosen item's value (a ValueListItem's DataValue), else the text.</summary>
        public object Value
        {
            get => SelectedItem is ValueListItem v ? v.DataValue : (object)Text;
            set
            {
                foreach (var item in Items)
                    if (Equals(item is ValueListItem v ? v.DataValue : item, value)) { SelectedItem = item; return; }
                Text = Convert.ToString(value);
            }
        }
        public event EventHandler<EditorButtonEventArgs> EditorButtonClick;
        public event EventHandler<BeforeEditorButtonDropDownEventArgs> BeforeEditorButtonDropDown;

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
