// Stand-in for the Infragistics NetAdvantage WinForms controls the record card (CynoDor.Developer, 025/027) uses: tab
// control, tree, tool tips, group box, masked/date/check/picture editors, editor buttons, the grid combo and the
// UI element creation filter; built on WinForms' own controls, only the members the card's files use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public enum EmbeddableElementDisplayStyle { Default, Standard, Office2000, OfficeXP, Office2003, Office2007, Office, XP, WindowsVista, VisualStudio2005, VisualStudio, Standard2 }
    public enum ButtonDisplayStyle { Always, OnMouseEnter, OnMouseEnterOrFocus, Never, WhenNeeded, OnFocus }
    public enum DropDownStyle { Default, DropDown, DropDownList }
    public enum ScaleImage { Never, Always, OnlyWhenNeeded }
    public enum AlphaBlendMode { Optimized, Standard, Disabled }
    public enum ToolTipImage { Default, None, Error, Info, Warning, Question }
    public enum UIElementButtonStyle { Default, Flat, Button, Borderless }

    public class AppearanceBase : Appearance { }

    /// <summary>An item of a value list (combo editors): data value and display text.</summary>
    public class ValueListItem
    {
        public ValueListItem() { }
        public ValueListItem(object dataValue) { DataValue = dataValue; }
        public ValueListItem(object dataValue, string displayText) { DataValue = dataValue; DisplayText = displayText; }
        public object DataValue { get; set; }
        public string DisplayText { get; set; }
        public object Tag { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public override string ToString() => DisplayText ?? Convert.ToString(DataValue);
    }

    public interface IUIElementCreationFilter
    {
        void AfterCreateChildElements(UIElement parent);
        bool BeforeCreateChildElements(UIElement parent);
    }

    public class BeforeExitEditModeEventArgs : CancelEventArgs
    {
        public BeforeExitEditModeEventArgs(bool forceExit, bool cancellingEditOperation) { ForceExit = forceExit; CancellingEditOperation = cancellingEditOperation; }
        public bool ForceExit { get; }
        public bool CancellingEditOperation { get; }
    }

    /// <summary>UI elements of an editor (the creation filter's view of it).</summary>
    public class EditorWithTextUIElement : UIElement { public EditorWithTextUIElement() : base((Infragistics.Shared.ISelectableItem)null) { } }
    public class EditorWithComboUIElement : UIElement { public EditorWithComboUIElement() : base((Infragistics.Shared.ISelectableItem)null) { } }
    public class DropDownButtonUIElement : UIElement { public DropDownButtonUIElement() : base((Infragistics.Shared.ISelectableItem)null) { } }

    public class ValidateCheckStateEventArgs : EventArgs
    {
        // the record card (025/027)
        public CheckState NewCheckState { get; set; }
        public ValidateCheckStateEventArgs(CheckState newValue) { NewValue = newValue; }
        public CheckState NewValue { get; }
        public bool Cancel { get; set; }
    }
}

namespace Infragistics.Win.UltraWinTabControl
{
    public enum ViewStyle { Default, Standard, Office2003, VisualStudio2005, Office2007, Office, VisualStudio, XP }
    public enum TabStyle { Default, Flat, Office, PropertyPage, StateButtons, VisualStudio, Wizard }

    /// <summary>A tab: its page is a WinForms TabPage shown in the owning UltraTabControl.</summary>
    public class UltraTab
    {
        public UltraTab() : this(null, null) { }
        public UltraTab(string key, string text)
        {
            Key = key;
            TabPage = new UltraTabPageControl { Tab = this };
            Text = text ?? key;
        }
        public string Key { get; set; }
        public string Text { get => TabPage.Text; set => TabPage.Text = value; }
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get => TabPage.Enabled; set => TabPage.Enabled = value; }
        public int Index => TabControl == null ? -1 : TabControl.Tabs.IndexOf(this);
        public bool Selected { get => TabControl != null && TabControl.SelectedTab == this; set { if (value && TabControl != null) TabControl.SelectedTab = this; } }
        public bool Active => Selected;
        public UltraTabPageControl TabPage { get; internal set; }
        public UltraTabControl TabControl { get; internal set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance ActiveAppearance { get; set; } = new Appearance();
        public Appearance SelectedAppearance { get; set; } = new Appearance();
        public override string ToString() => Text;
    }

    /// <summary>The page of a tab (a WinForms TabPage).</summary>
    public class UltraTabPageControl : TabPage
    {
        public UltraTab Tab { get; set; }
    }

    /// <summary>Controls shown on every page (kept here, placed on the active page).</summary>
    public class UltraTabSharedControlsPage : Panel { }

    public class UltraTabsCollection : IEnumerable<UltraTab>
    {
        private readonly UltraTabControl _owner;
        private readonly List<UltraTab> _tabs = new List<UltraTab>();
        internal UltraTabsCollection(UltraTabControl owner) { _owner = owner; }

        public int Count => _tabs.Count;
        public UltraTab this[int index] => _tabs[index];
        public UltraTab this[string key] => _tabs.FirstOrDefault(t => string.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase));
        public bool Exists(string key) => this[key] != null;
        public int IndexOf(UltraTab tab) => _tabs.IndexOf(tab);
        public UltraTab Add() => Add(null, null);
        public UltraTab Add(string key) => Add(key, key);
        public UltraTab Add(string key, string text) { var t = new UltraTab(key, text); Add(t); return t; }
        public int Add(UltraTab tab)
        {
            tab.TabControl = _owner;
            tab.TabPage.Tab = tab;
            _tabs.Add(tab);
            _owner.TabPages.Add(tab.TabPage);
            return _tabs.Count - 1;
        }
        public void AddRange(UltraTab[] tabs) { foreach (var t in tabs) Add(t); }
        public void Remove(UltraTab tab) { _tabs.Remove(tab); _owner.TabPages.Remove(tab.TabPage); }
        public void Clear() { _tabs.Clear(); _owner.TabPages.Clear(); }
        public TabEnumerator GetEnumerator() => new TabEnumerator(_tabs);
        IEnumerator<UltraTab> IEnumerable<UltraTab>.GetEnumerator() => _tabs.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _tabs.GetEnumerator();

        public class TabEnumerator : IEnumerator<UltraTab>
        {
            private readonly List<UltraTab> _list;
            private int _pos = -1;
            internal TabEnumerator(List<UltraTab> list) { _list = list; }
            public UltraTab Current => _list[_pos];
            object IEnumerator.Current => Current;
            public bool MoveNext() => ++_pos < _list.Count;
            public void Reset() => _pos = -1;
            public void Dispose() { }
        }
    }

    public class ActiveTabChangedEventArgs : EventArgs
    {
        public ActiveTabChangedEventArgs(UltraTab tab, UltraTab previousTab) { Tab = tab; PreviousSelectedTab = previousTab; }
        public UltraTab Tab { get; }
        public UltraTab PreviousSelectedTab { get; }
    }

    public class SelectedTabChangedEventArgs : ActiveTabChangedEventArgs
    {
        public SelectedTabChangedEventArgs(UltraTab tab, UltraTab previousTab) : base(tab, previousTab) { }
    }

    /// <summary>Tab control over WinForms' TabControl: UltraTabs, a shared controls page, active tab events.</summary>
    public class UltraTabControl : TabControl, ISupportInitialize
    {
        // the record card (025/027)
        public Color BackColorInternal { get => BackColor; set => BackColor = value; }
        private UltraTab _previous;
        private UltraTabSharedControlsPage _shared;

        public UltraTabControl() { Tabs = new UltraTabsCollection(this); }

        public UltraTabsCollection Tabs { get; }
        public ViewStyle ViewStyle { get; set; }
        public TabStyle Style { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance ClientAreaAppearance { get; set; } = new Appearance();
        public Appearance ActiveTabAppearance { get; set; } = new Appearance();
        public Appearance SelectedTabAppearance { get; set; } = new Appearance();
        public DefaultableBoolean ShowTabListButton { get; set; }
        public DefaultableBoolean UseHotTracking { get; set; }
        public UIElementBorderStyle TabHeaderAreaBorderStyle { get; set; }
        public Size TabSize { get; set; }

        public UltraTabSharedControlsPage SharedControlsPage
        {
            get => _shared;
            set { _shared = value; if (value != null) value.Visible = false; }
        }

        public new UltraTab SelectedTab
        {
            get => (base.SelectedTab as UltraTabPageControl)?.Tab;
            set { if (value != null) base.SelectedTab = value.TabPage; }
        }

        public UltraTab ActiveTab { get => SelectedTab; set => SelectedTab = value; }

        public event EventHandler<ActiveTabChangedEventArgs> ActiveTabChanged;
        public event EventHandler<SelectedTabChangedEventArgs> SelectedTabChanged;

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            var tab = SelectedTab;
            ActiveTabChanged?.Invoke(this, new ActiveTabChangedEventArgs(tab, _previous));
            SelectedTabChanged?.Invoke(this, new SelectedTabChangedEventArgs(tab, _previous));
            _previous = tab;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

// Infragistics.Win.UltraWinTree: Tree.cs (main's copy, with the extended selection 029 uses).

namespace Infragistics.Win.UltraWinToolTip
{
    public class UltraToolTipInfo
    {
        public UltraToolTipInfo() { }
        public UltraToolTipInfo(string toolTipText, ToolTipImage toolTipImage, string toolTipTitle, DefaultableBoolean enabled)
        {
            ToolTipText = toolTipText; ToolTipImage = toolTipImage; ToolTipTitle = toolTipTitle; Enabled = enabled;
        }
        public string ToolTipText { get; set; }
        public string ToolTipTitle { get; set; }
        public ToolTipImage ToolTipImage { get; set; }
        public DefaultableBoolean Enabled { get; set; }
    }

    /// <summary>Tool tips for the controls of a form (WinForms ToolTip).</summary>
    public class UltraToolTipManager : Component
    {
        private readonly ToolTip _toolTip = new ToolTip();
        private readonly Dictionary<Control, UltraToolTipInfo> _infos = new Dictionary<Control, UltraToolTipInfo>();
        public UltraToolTipManager() { }
        public UltraToolTipManager(IContainer container) { container?.Add(this); }
        public Control ContainingControl { get; set; }
        public int InitialDelay { get => _toolTip.InitialDelay; set => _toolTip.InitialDelay = value; }
        public void SetUltraToolTip(Control control, UltraToolTipInfo info)
        {
            _infos[control] = info;
            _toolTip.SetToolTip(control, info?.Enabled == DefaultableBoolean.False ? null : info?.ToolTipText);
        }
        public UltraToolTipInfo GetUltraToolTip(Control control)
        {
            if (!_infos.TryGetValue(control, out var info)) { info = new UltraToolTipInfo(); _infos[control] = info; }
            return info;
        }
        protected override void Dispose(bool disposing) { if (disposing) _toolTip.Dispose(); base.Dispose(disposing); }
    }
}

namespace Infragistics.Win.Misc
{
    public enum GroupBoxViewStyle { Default, Office2007, Office2000, OfficeXP, Office2003, Office, XP, VisualStudio, VisualStudio2005, Rectangular, RectangularBorder }
    public enum GroupBoxBorderStyle { Default, None, Rectangular3D, RectangularSolid, HeaderSolid, RectangularInset }

    public class UltraGroupBox : System.Windows.Forms.GroupBox, ISupportInitialize
    {
        // the record card (025/027)
        public bool SupportThemes { get; set; }
        public GroupBoxViewStyle ViewStyle { get; set; }
        public GroupBoxBorderStyle BorderStyle { get; set; }
        public Appearance ContentAreaAppearance { get; set; } = new Appearance();
        public Appearance HeaderAppearance { get; set; } = new Appearance();
        public Appearance Appearance { get; set; } = new Appearance();
        public void BeginInit() { }
        public void EndInit() { }
    }

    // 029 (CynoDor.Base ExpandableGroupBox)
    public class UltraExpandableGroupBox : UltraGroupBox { }
}

namespace Infragistics.Win.UltraWinMaskedEdit
{
    public enum EditAsType { UseSpecifiedMask, String, Integer, Double, DoubleUnlimited, LongUnlimited, Currency, Date, Time, DateTime }

    /// <summary>Masked editor: the input mask keeps its text; Value is the text (no mask engine).</summary>
    public class UltraMaskedEdit : System.Windows.Forms.TextBox
    {
        // the record card (025/027)
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public AlphaBlendMode AlphaBlendMode { get; set; }
        public string InputMask { get; set; }
        public EditAsType EditAs { get; set; }
        public MaskMode DataMode { get; set; }
        public MaskMode DisplayMode { get; set; }
        public char PromptChar { get; set; } = '_';
        public object Value { get => Text; set => Text = Convert.ToString(value); }
        public Appearance Appearance { get; set; } = new Appearance();
    }
}

namespace Infragistics.Win.UltraWinEditors
{
    public class EditorButtonBase
    {
        public string Key { get; set; }
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public Appearance Appearance { get; set; } = new Appearance();
        public string Text { get; set; }
        public int Width { get; set; }
    }

    public class EditorButton : EditorButtonBase
    {
        public EditorButton() { }
        public EditorButton(string key) { Key = key; }
    }

    /// <summary>An editor button that drops a control down (the control's owner button is found by FromControl).</summary>
    public class DropDownEditorButton : EditorButton
    {
        // the record card (025/027)
        public object Editor { get; set; }
        public bool AutoFocus { get; set; }
        private static readonly Dictionary<Control, DropDownEditorButton> Owners = new Dictionary<Control, DropDownEditorButton>();
        private Control _control;
        public DropDownEditorButton() { }
        public DropDownEditorButton(string key) : base(key) { }
        public DefaultableBoolean RightAlignDropDown { get; set; }
        public bool IsDroppedDown { get; private set; }
        public Control Control
        {
            get => _control;
            set { if (_control != null) Owners.Remove(_control); _control = value; if (value != null) Owners[value] = this; }
        }
        public static DropDownEditorButton FromControl(Control control) =>
            control != null && Owners.TryGetValue(control, out var b) ? b : null;
        public void DropDown() { IsDroppedDown = true; if (_control != null) _control.Visible = true; }
        public void CloseUp() { IsDroppedDown = false; if (_control != null) _control.Visible = false; }
    }

    public class EditorButtonsCollection : IEnumerable<EditorButtonBase>
    {
        private readonly List<EditorButtonBase> _list = new List<EditorButtonBase>();
        public int Count => _list.Count;
        public EditorButtonBase this[int index] => _list[index];
        public EditorButtonBase this[string key] => _list.FirstOrDefault(b => b.Key == key);
        public int Add(EditorButtonBase button) { _list.Add(button); return _list.Count - 1; }
        public void Clear() => _list.Clear();
        public IEnumerator<EditorButtonBase> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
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

    public class UltraCheckEditor : System.Windows.Forms.CheckBox, ISupportInitialize
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public event EventHandler<ValidateCheckStateEventArgs> ValidateCheckState;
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

    public class UltraPictureBox : System.Windows.Forms.PictureBox, ISupportInitialize
    {
        // the record card (025/027)
        public Color BorderShadowColor { get; set; }
        public int BorderShadowDepth { get; set; }
        public bool DrawBorderShadow { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public UIElementBorderStyle BorderStyle2 { get; set; }
        public ScaleImage ScaleImage { get; set; }
        public void BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }

    public class UltraDateTimeEditor : DateTimePicker, ISupportInitialize
    {
        // the record card (025/027)
        public bool ReadOnly { get => !Enabled; set => Enabled = !value; }
        public string MaskInput { get => CustomFormat; set { CustomFormat = value; Format = DateTimePickerFormat.Custom; } }
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public ButtonDisplayStyle DropDownButtonDisplayStyle { get; set; }
        public object Value2 { get => Value; set { if (value is DateTime d) Value = d; } }
        public Appearance Appearance { get; set; } = new Appearance();
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace Infragistics.Win.UltraWinGrid
{
    public enum UltraComboStyle { DropDown, DropDownList }
    public enum UltraComboAction { CloseDropdown, Dropdown, FirstRowInBand, LastRowInBand, NextRow, PrevRow }
    public enum TabNavigation { NextCell, NextControl, NextControlOnLastCell }
    public enum ScrollStyle { Default, Deferred, Immediate }
    public enum ColumnStyle { Default, Edit, Image, CheckBox, DropDown, DropDownList, Button }
    public enum ColumnAutoSizeMode { Default, None, VisibleRows, SiblingRowsOnly, AllRowsInBand }
    public enum ViewStyle { SingleBand, MultiBand }
    public enum UpdateMode { OnRowChange, OnCellChange, OnUpdate, OnRowChangeOrLostFocus, OnCellChangeOrLostFocus }

    public class InitializeRowEventArgs : EventArgs
    {
        public InitializeRowEventArgs(UltraGridRow row, bool reInitialize) { Row = row; ReInitialize = reInitialize; }
        public UltraGridRow Row { get; }
        public bool ReInitialize { get; }
    }

    public class RowSelectedEventArgs : EventArgs
    {
        public RowSelectedEventArgs(UltraGridRow row) { Row = row; }
        public UltraGridRow Row { get; }
    }

    /// <summary>Grid combo: a combo box over a bound list (display member's text, value member's value); its rows and
    /// layout are those of a drop-down UltraGrid bound to the same list.</summary>
    public class UltraCombo : System.Windows.Forms.ComboBox, ISupportInitialize
    {
        // the record card (025/027)
        public new Size Padding { get => new Size(base.Padding.Left, base.Padding.Top); set => base.Padding = new Padding(value.Width, value.Height, value.Width, value.Height); }
        private readonly UltraGrid _grid = new UltraGrid();
        private UltraComboStyle _style;
        public new UltraComboStyle DropDownStyle
        {
            get => _style;
            set { _style = value; base.DropDownStyle = value == UltraComboStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }
        public Appearance Appearance { get; set; } = new Appearance();
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public IUIElementCreationFilter CreationFilter { get; set; }
        public bool ReadOnly { get => !Enabled; set => Enabled = !value; }
        public CharacterCasing CharacterCasing { get; set; }
        public event EventHandler<RowSelectedEventArgs> RowSelected;
        public event EventHandler<InitializeLayoutEventArgs> InitializeLayout;
        public event EventHandler AfterCloseUp;
        public event CancelEventHandler BeforeDropDown;

        public UltraCombo() { _grid.InitializeLayout += (s, e) => InitializeLayout?.Invoke(this, e); }

        public UltraGridLayout DisplayLayout => _grid.DisplayLayout;
        public RowsCollection Rows => _grid.Rows;

        public new object DataSource
        {
            get => base.DataSource;
            set { _grid.DataSource = value; base.DataSource = value; }
        }

        public UltraGridRow ActiveRow
        {
            get => SelectedIndex >= 0 && SelectedIndex < _grid.Rows.Count ? _grid.Rows[SelectedIndex] : null;
            set => SelectedIndex = value == null ? -1 : value.Index;
        }
        public UltraGridRow SelectedRow { get => ActiveRow; set => ActiveRow = value; }

        public object Value
        {
            get => SelectedIndex < 0 ? null : SelectedValue ?? (object)Text;
            set { if (value == null || value is DBNull) SelectedIndex = -1; else SelectedValue = value; }
        }

        public bool PerformAction(UltraComboAction action)
        {
            switch (action)
            {
                case UltraComboAction.CloseDropdown: DroppedDown = false; break;
                case UltraComboAction.Dropdown: DroppedDown = true; break;
                case UltraComboAction.FirstRowInBand: if (Items.Count > 0) SelectedIndex = 0; break;
                case UltraComboAction.LastRowInBand: if (Items.Count > 0) SelectedIndex = Items.Count - 1; break;
                case UltraComboAction.NextRow: if (SelectedIndex < Items.Count - 1) SelectedIndex++; break;
                case UltraComboAction.PrevRow: if (SelectedIndex > 0) SelectedIndex--; break;
            }
            return true;
        }
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            RowSelected?.Invoke(this, new RowSelectedEventArgs(ActiveRow));
        }
        protected override void OnDropDown(EventArgs e)
        {
            BeforeDropDown?.Invoke(this, new CancelEventArgs());
            base.OnDropDown(e);
        }
        protected override void OnDropDownClosed(EventArgs e) { base.OnDropDownClosed(e); AfterCloseUp?.Invoke(this, e); }
        protected override void Dispose(bool disposing) { if (disposing) _grid.Dispose(); base.Dispose(disposing); }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
