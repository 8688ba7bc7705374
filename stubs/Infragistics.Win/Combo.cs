// Stand-in for UltraCombo and the further grid members of Infragistics.Win.UltraWinGrid (Infragistics NetAdvantage for
// WinForms): a WinForms ComboBox over the rows of a (hidden) UltraGrid bound to the same list; only the members the
// CynoDor parts use.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public enum UltraComboStyle { Default, DropDown, DropDownList }
    public enum UltraComboAction { FirstRow, LastRow, NextRow, PrevRow, FirstRowInBand, Dropdown, CloseDropdown }
    public enum Activation { AllowEdit, ActivateOnly, NoEdit, Disabled }
    public enum ColumnStyle { Default, Edit, EditButton, Button, CheckBox, DropDown, DropDownList, Image, Date, Integer, Double, URL }
    public enum ButtonDisplayStyle { Default, Always, OnMouseEnter, OnCellActivate, OnRowActivate }
    public enum ViewStyle { SingleBand, MultiBand }
    public enum UpdateMode { OnRowChange, OnCellChange, OnUpdate, OnRowChangeOrLostFocus, OnCellChangeOrLostFocus }
    public enum TabNavigation { NextCell, NextControl, NextControlOnLastCell }
    public enum ScrollStyle { Deferred, Immediate }
    public enum ColumnAutoSizeMode { Default, None, VisibleRows, AllRowsInBand, SiblingRowsOnly }

    public class RowSelectedEventArgs : EventArgs
    {
        public RowSelectedEventArgs(UltraGridRow row) { Row = row; }
        public UltraGridRow Row { get; }
    }

    public class InitializeRowEventArgs : EventArgs
    {
        public InitializeRowEventArgs(UltraGridRow row, bool reInitialize) { Row = row; ReInitialize = reInitialize; }
        public UltraGridRow Row { get; }
        public bool ReInitialize { get; }
    }

    public class UltraCombo : ComboBox, ISupportInitialize
    {
        // the record card (025/027)
        public new System.Drawing.Size Padding { get => new System.Drawing.Size(base.Padding.Left, base.Padding.Top); set => base.Padding = new Padding(value.Width, value.Height, value.Width, value.Height); }
        private readonly UltraGrid _grid = new UltraGrid { Visible = false };
        private UltraComboStyle _style;

        public event EventHandler<RowSelectedEventArgs> RowSelected;
        public event EventHandler<InitializeLayoutEventArgs> InitializeLayout;
        public event CancelEventHandler BeforeDropDown;
        public event EventHandler AfterCloseUp;

        public UltraCombo()
        {
            _grid.InitializeLayout += (s, e) => InitializeLayout?.Invoke(this, e);
            _grid.BindingContext = new BindingContext();
        }

        public UltraGridLayout DisplayLayout => _grid.DisplayLayout;
        public RowsCollection Rows => _grid.Rows;
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public ButtonDisplayStyle DropDownButtonDisplayStyle { get; set; }
        public bool ReadOnly { get => !Enabled; set => Enabled = !value; }
        public CharacterCasing CharacterCasing { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public IUIElementCreationFilter CreationFilter { get; set; }
        public Control Editor => this;

        public new object DataSource
        {
            get => base.DataSource;
            set { _grid.DataSource = value; base.DataSource = value; }
        }

        public new UltraComboStyle DropDownStyle
        {
            get => _style;
            set { _style = value; base.DropDownStyle = value == UltraComboStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }

        /// <summary>The row of the chosen entry.</summary>
        public UltraGridRow SelectedRow
        {
            get => SelectedIndex < 0 || SelectedIndex >= Rows.Count ? null : Rows[SelectedIndex];
            set => SelectedIndex = value?.Index ?? -1;
        }

        public UltraGridRow ActiveRow { get => SelectedRow; set => SelectedRow = value; }

        /// <summary>The chosen entry's ValueMember value, else the text.</summary>
        public object Value
        {
            get => SelectedIndex >= 0 && !string.IsNullOrEmpty(ValueMember) ? SelectedValue : Text;
            set
            {
                if (!string.IsNullOrEmpty(ValueMember) && value != null && !(value is DBNull)) SelectedValue = value;
                else Text = Convert.ToString(value);
            }
        }

        public bool PerformAction(UltraComboAction action)
        {
            switch (action)
            {
                case UltraComboAction.FirstRow:
                case UltraComboAction.FirstRowInBand: if (Items.Count > 0) SelectedIndex = 0; return true;
                case UltraComboAction.LastRow: if (Items.Count > 0) SelectedIndex = Items.Count - 1; return true;
                case UltraComboAction.NextRow: if (SelectedIndex < Items.Count - 1) SelectedIndex++; return true;
                case UltraComboAction.PrevRow: if (SelectedIndex > 0) SelectedIndex--; return true;
                case UltraComboAction.Dropdown: DroppedDown = true; return true;
                default: DroppedDown = false; return true;
            }
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            RowSelected?.Invoke(this, new RowSelectedEventArgs(SelectedRow));
        }

        protected override void OnDropDown(EventArgs e)
        {
            var ce = new CancelEventArgs();
            BeforeDropDown?.Invoke(this, ce);
            base.OnDropDown(e);
        }

        protected override void OnDropDownClosed(EventArgs e)
        {
            base.OnDropDownClosed(e);
            AfterCloseUp?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            if (CharacterCasing == CharacterCasing.Upper && Text != Text.ToUpper()) Text = Text.ToUpper();
            else if (CharacterCasing == CharacterCasing.Lower && Text != Text.ToLower()) Text = Text.ToLower();
            else base.OnTextChanged(e);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
