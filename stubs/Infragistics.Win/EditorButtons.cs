// Stand-in for the editor buttons and further editors of Infragistics.Win.UltraWinEditors, Infragistics.Win.Misc and
// Infragistics.Win.UltraWinMaskedEdit (Infragistics NetAdvantage for WinForms), built on WinForms' Button, CheckBox,
// PictureBox, DateTimePicker, MaskedTextBox and GroupBox; only the members the CynoDor parts use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.Misc;

namespace Infragistics.Win
{
    public enum ButtonDisplayStyle { Always, Never, OnMouseEnter, OnMouseHover, WhenNeeded }
    public enum EmbeddableElementDisplayStyle { Default, Standard, Office2000, Office2003, VisualStudio2005, XP, Office2007, WindowsVista }
    public enum ScaleImage { Default, Never, OnlyWhenNeeded, Always }
    public enum AlphaBlendMode { Default, Disabled, Optimized, Standard }
    public enum DropDownStyle { Default, DropDown, DropDownList }

    /// <summary>Lets a caller change the elements a control builds (here: asked before/after an editor shows its buttons).</summary>
    public interface IUIElementCreationFilter
    {
        void AfterCreateChildElements(UIElement parent);
        bool BeforeCreateChildElements(UIElement parent);
    }

    public class BeforeExitEditModeEventArgs : CancelEventArgs
    {
        public bool ForceExit { get; set; }
        public bool ApplyChanges { get; set; } = true;
    }

    public class ValidateCheckStateEventArgs : CancelEventArgs
    {
        public ValidateCheckStateEventArgs(CheckState newValue) { NewValue = newValue; NewCheckState = newValue; }
        public CheckState NewValue { get; }
        // the record card (025) reads and sets the state to take
        public CheckState NewCheckState { get; set; }
    }

    /// <summary>An entry of a value list: the value and the text shown.</summary>
    public class ValueListItem
    {
        public ValueListItem() { }
        public ValueListItem(object dataValue, string displayText) { DataValue = dataValue; DisplayText = displayText; }
        public object DataValue { get; set; }
        public string DisplayText { get; set; }
        public object Tag { get; set; }
        public override string ToString() => DisplayText ?? Convert.ToString(DataValue);
    }
}

namespace Infragistics.Win.UltraWinEditors
{
    public abstract class EditorButtonBase
    {
        private bool _visible = true;
        protected EditorButtonBase(string key) { Key = key; }
        public string Key { get; set; }
        public object Tag { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        /// <summary>The editor the button belongs to.</summary>
        public object Editor { get; internal set; }
        internal System.Windows.Forms.Button Face;
        public bool Visible { get => _visible; set { _visible = value; if (Face != null) Face.Visible = value; } }
    }

    public class EditorButton : EditorButtonBase
    {
        public EditorButton() : base(null) { }
        public EditorButton(string key) : base(key) { }
        public string Text { get; set; } = "...";
    }

    /// <summary>A button that drops down its Control below the editor.</summary>
    public class DropDownEditorButton : EditorButtonBase
    {
        private static readonly Dictionary<Control, DropDownEditorButton> Shown = new Dictionary<Control, DropDownEditorButton>();
        private UltraPopupControlContainer _popup;

        public DropDownEditorButton() : base(null) { }
        public DropDownEditorButton(string key) : base(key) { }

        public Control Control { get; set; }
        public DefaultableBoolean RightAlignDropDown { get; set; }
        public bool AutoFocus { get; set; } = true;
        public bool IsDroppedDown => _popup != null && _popup.IsDisplayed;

        public void DropDown()
        {
            if (Control == null || Editor == null) return;
            CloseUp();
            _popup = new UltraPopupControlContainer { PopupControl = Control };
            Shown[Control] = this;
            _popup.Show((Control)Editor);
            if (AutoFocus) Control.Focus();
        }

        public void CloseUp()
        {
            _popup?.Close();
            _popup = null;
            if (Control != null) Shown.Remove(Control);
        }

        /// <summary>The button whose drop-down shows the control, or Nothing.</summary>
        public static DropDownEditorButton FromControl(Control control) => control != null && Shown.TryGetValue(control, out var b) ? b : null;
    }

    public class EditorButtonEventArgs : EventArgs
    {
        public EditorButtonEventArgs(EditorButtonBase button, object context) { Button = button; Context = context; }
        public EditorButtonBase Button { get; }
        public object Context { get; }
    }

    public class BeforeEditorButtonDropDownEventArgs : CancelEventArgs
    {
        public BeforeEditorButtonDropDownEventArgs(DropDownEditorButton button, object context) { Button = button; Context = context; }
        public DropDownEditorButton Button { get; }
        public object Context { get; }
    }

    /// <summary>Buttons shown at the right edge inside an editor.</summary>
    public class EditorButtonsCollection : IEnumerable<EditorButtonBase>
    {
        private readonly List<EditorButtonBase> _buttons = new List<EditorButtonBase>();
        private readonly Control _editor;
        private readonly Action<EditorButtonBase> _clicked;

        internal EditorButtonsCollection(Control editor, Action<EditorButtonBase> clicked) { _editor = editor; _clicked = clicked; }

        public int Count => _buttons.Count;
        public EditorButtonBase this[int index] => _buttons[index];
        public EditorButtonBase this[string key] => _buttons.Find(b => b.Key == key);
        public bool Exists(string key) => _buttons.Exists(b => b.Key == key);

        public void Add(EditorButtonBase button)
        {
            _buttons.Add(button);
            button.Editor = _editor;
            var text = button is EditorButton eb ? eb.Text : "▾";
            button.Face = new System.Windows.Forms.Button { Text = text, Width = 20, Dock = DockStyle.Right, Visible = button.Visible, TabStop = false };
            button.Face.Click += (s, e) => _clicked(button);
            _editor.Controls.Add(button.Face);
        }

        public void Clear() { foreach (var b in _buttons) b.Face?.Dispose(); _buttons.Clear(); }

        internal void CloseDropDowns() { foreach (var b in _buttons) (b as DropDownEditorButton)?.CloseUp(); }

        public IEnumerator<EditorButtonBase> GetEnumerator() => _buttons.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraCheckEditor : CheckBox, ISupportInitialize
    {
        public event EventHandler<ValidateCheckStateEventArgs> ValidateCheckState;
        public Appearance Appearance { get; set; } = new Appearance();

        protected override void OnClick(EventArgs e)
        {
            var next = CheckState == CheckState.Checked ? CheckState.Unchecked : CheckState.Checked;
            var args = new ValidateCheckStateEventArgs(next);
            ValidateCheckState?.Invoke(this, args);
            if (!args.Cancel) base.OnClick(e);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class UltraPictureBox : PictureBox, ISupportInitialize
    {
        private object _image;
        public UltraPictureBox() { SizeMode = PictureBoxSizeMode.Zoom; }
        /// <summary>The image shown (an Image).</summary>
        public new object Image { get => _image; set { _image = value; base.Image = value as Image; } }
        public Appearance Appearance { get; set; } = new Appearance();
        public ScaleImage ScaleImage { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
        public Color BorderShadowColor { get; set; }
        public int BorderShadowDepth { get; set; }
        public bool DrawBorderShadow { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class UltraDateTimeEditor : DateTimePicker, ISupportInitialize
    {
        public UltraDateTimeEditor() { ShowCheckBox = true; Format = DateTimePickerFormat.Short; }
        /// <summary>The date, or Nothing when none is set.</summary>
        public new object Value
        {
            get => Checked ? (object)base.Value : null;
            set
            {
                if (value == null || value is DBNull) { Checked = false; return; }
                base.Value = Convert.ToDateTime(value);
                Checked = true;
            }
        }
        public bool ReadOnly { get => !Enabled; set => Enabled = !value; }
        public string MaskInput { get => CustomFormat; set { CustomFormat = value; Format = string.IsNullOrEmpty(value) ? DateTimePickerFormat.Short : DateTimePickerFormat.Custom; } }
        public Appearance Appearance { get; set; } = new Appearance();
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public ButtonDisplayStyle DropDownButtonDisplayStyle { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace Infragistics.Win.UltraWinMaskedEdit
{
    public enum EditAsType { UseSpecifiedMask, String, Double, DoubleUnlimited, Long, LongUnlimited, Integer, Date, Time, DateTime, Currency }

    public class UltraMaskedEdit : MaskedTextBox, ISupportInitialize
    {
        public string InputMask { get => Mask; set => Mask = (value ?? "").Replace('n', '0'); }
        public EditAsType EditAs { get; set; }
        public MaskMode DisplayMode { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public AlphaBlendMode AlphaBlendMode { get; set; }
        /// <summary>The entered text with the mask's literals.</summary>
        public object Value { get => Text; set => Text = Convert.ToString(value); }
        private char _promptChar = '_';
        /// <summary>Char 0 (the record card's EditBox) shows no prompt: the box takes a blank for it.</summary>
        public new char PromptChar { get => _promptChar; set { _promptChar = value; base.PromptChar = value == '\0' ? ' ' : value; } }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace Infragistics.Win.Misc
{
    public enum GroupBoxViewStyle { Default, Office2000, Office2003, VisualStudio2005, XP, RectangularBorder, Office2007 }

    public class UltraGroupBox : GroupBox, ISupportInitialize
    {
        public GroupBoxViewStyle ViewStyle { get; set; }
        public Appearance HeaderAppearance { get; set; } = new Appearance();
        public Appearance ContentAreaAppearance { get; set; } = new Appearance();
        public bool SupportThemes { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A group box that can be collapsed (029 ExpandableGroupBox derives from it).</summary>
    public class UltraExpandableGroupBox : UltraGroupBox { }
}
