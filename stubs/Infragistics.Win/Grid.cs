// Stand-in for the namespace Infragistics.Win.UltraWinGrid (Infragistics NetAdvantage for WinForms): UltraGrid as a
// WinForms DataGridView with the grid's layout/band/column/row/cell objects and events over it; only the members the
// CynoDor parts use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Win.UltraWinMaskedEdit;

namespace Infragistics.Win.UltraWinGrid
{
    public enum SortIndicator { None, Ascending, Descending, Disabled }
    public enum AutoFitStyle { None, ResizeAllColumns, ExtendLastColumn }
    public enum AllowAddNew { Default, No, Yes, TemplateOnBottom, TemplateOnTop, FixedAddRowOnTop, FixedAddRowOnBottom }
    public enum AllowColSwapping { Default, NotAllowed, WithinBand, WithinGroup }
    public enum AllowGroupMoving { Default, NotAllowed, WithinBand, WithinGroup }
    public enum AllowGroupSwapping { Default, NotAllowed, WithinBand, WithinGroup }
    public enum RowLayoutSizing { Default, None, Horizontal, Vertical, Both }
    public enum ColumnSizingArea { Default, HeadersOnly, CellsOnly, EntireColumn }
    public enum HeaderClickAction { Default, Select, SortSingle, SortMulti, ExternalSortSingle, ExternalSortMulti }
    public enum RowSizing { Default, Fixed, Free, Sychronized, AutoFixed, AutoFree }
    public enum SelectType { Default, None, Single, Extended, SingleAutoDrag, ExtendedAutoDrag }
    public enum ScrollBounds { ScrollToLastItem, ScrollToFill }
    public enum CellClickAction { Default, Edit, RowSelect, CellSelect, EditAndSelectText }
    public enum PerformAutoSizeType { None, VisibleRows, AllRowsInBand }
    public enum UltraGridAction { EnterEditMode, ExitEditMode, FirstRowInBand, LastRowInBand, NextRow, PrevRow, DeleteRows, Copy, Paste }

    public class InitializeLayoutEventArgs : EventArgs
    {
        public InitializeLayoutEventArgs(UltraGridLayout layout) { Layout = layout; }
        public UltraGridLayout Layout { get; }
    }

    public class BandEventArgs : EventArgs
    {
        public BandEventArgs(UltraGridBand band) { Band = band; }
        public UltraGridBand Band { get; }
    }

    public class CellEventArgs : EventArgs
    {
        public CellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class BeforeRowsDeletedEventArgs : CancelEventArgs
    {
        public BeforeRowsDeletedEventArgs(UltraGridRow[] rows) { Rows = rows; }
        public UltraGridRow[] Rows { get; }
        /// <summary>True: the grid asks the user before it deletes.</summary>
        public bool DisplayPromptMsg { get; set; } = true;
    }

    public class UltraGrid : DataGridView
    {
        // the record card (025/027)
        public UpdateMode UpdateMode { get; set; }
        public void ResetDisplayLayout() { }
        public event EventHandler<InitializeRowEventArgs> InitializeRow;
        public event EventHandler<CellEventArgs> AfterCellUpdate;
        protected override void OnRowsAdded(DataGridViewRowsAddedEventArgs e) { base.OnRowsAdded(e); for (int i = e.RowIndex; i < e.RowIndex + e.RowCount && i < base.Rows.Count; i++) if (!base.Rows[i].IsNewRow) InitializeRow?.Invoke(this, new InitializeRowEventArgs(GetRow(base.Rows[i]), false)); }
        protected override void OnCellValueChanged(DataGridViewCellEventArgs e) { base.OnCellValueChanged(e); if (e.RowIndex >= 0 && e.ColumnIndex >= 0) AfterCellUpdate?.Invoke(this, new CellEventArgs(new UltraGridCell(GetRow(base.Rows[e.RowIndex]), GetColumn(Columns[e.ColumnIndex])))); }
        private readonly Dictionary<DataGridViewRow, UltraGridRow> _rows = new Dictionary<DataGridViewRow, UltraGridRow>();
        private readonly Dictionary<DataGridViewColumn, UltraGridColumn> _columns = new Dictionary<DataGridViewColumn, UltraGridColumn>();
        private int _lastActiveRow = -1;
        private bool _sortingByCode;

        public event EventHandler AfterRowActivate;
        public event EventHandler<BandEventArgs> AfterSortChange;
        public event CancelEventHandler BeforeEnterEditMode;
        public event EventHandler<BeforeRowsDeletedEventArgs> BeforeRowsDeleted;
        public event EventHandler<CellEventArgs> ClickCellButton;
        public event EventHandler<InitializeLayoutEventArgs> InitializeLayout;

        public UltraGrid()
        {
            DisplayLayout = new UltraGridLayout(this);
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToResizeRows = false;
            MultiSelect = false;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            BackgroundColor = SystemColors.Window;
        }

        public UltraGridLayout DisplayLayout { get; }

        /// <summary>The bound list (DataTable, DataView …); binding builds the columns and raises InitializeLayout.</summary>
        public new object DataSource
        {
            get => base.DataSource;
            set
            {
                if (BindingContext == null) BindingContext = new BindingContext();
                _rows.Clear();
                _columns.Clear();
                _lastActiveRow = -1;
                _layoutColumns = null;
                base.DataSource = value;
                if (value != null) RaiseInitializeLayout();
            }
        }

        private DataGridViewColumn[] _layoutColumns;

        /// <summary>Raises InitializeLayout once for each new set of bound columns (binding may rebuild them when shown).</summary>
        private void RaiseInitializeLayout()
        {
            var cols = Columns.Cast<DataGridViewColumn>().ToArray();
            if (_layoutColumns != null && _layoutColumns.SequenceEqual(cols)) return;
            _layoutColumns = cols;
            _columns.Clear();
            _rows.Clear();
            DisplayLayout.ApplyOverride();
            InitializeLayout?.Invoke(this, new InitializeLayoutEventArgs(DisplayLayout));
        }

        /// <summary>An empty image cell shows the column's button image (a Button column's CellButtonAppearance.Image), as the grid draws a cell button; DataGridView under Mono cannot paint DBNull as an image.</summary>
        protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            base.OnCellFormatting(e);
            if (!(e.Value is DBNull) || e.ColumnIndex < 0 || !(Columns[e.ColumnIndex] is DataGridViewImageColumn)) return;
            e.Value = GetColumn(Columns[e.ColumnIndex]).CellButtonAppearance.Image;
            e.FormattingApplied = true;
        }

        protected override void OnDataBindingComplete(DataGridViewBindingCompleteEventArgs e)
        {
            base.OnDataBindingComplete(e);
            if (base.DataSource != null) RaiseInitializeLayout();
        }

        public new RowsCollection Rows => new RowsCollection(this);

        public UltraGridRow ActiveRow
        {
            get => CurrentRow == null || CurrentRow.IsNewRow ? null : GetRow(CurrentRow);
            set
            {
                if (value == null) { CurrentCell = null; _lastActiveRow = -1; }
                else value.Activate();
            }
        }

        public UltraGridCell ActiveCell
        {
            get => CurrentCell == null || CurrentCell.RowIndex < 0 ? null : new UltraGridCell(GetRow(base.Rows[CurrentCell.RowIndex]), GetColumn(CurrentCell.OwningColumn));
            set { if (value != null) CurrentCell = base.Rows[value.Row.Index].Cells[value.Column.Key]; }
        }

        public bool PerformAction(UltraGridAction action)
        {
            switch (action)
            {
                case UltraGridAction.ExitEditMode: return EndEdit();
                case UltraGridAction.EnterEditMode: return BeginEdit(true);
                case UltraGridAction.FirstRowInBand: if (Rows.Count > 0) Rows[0].Activate(); return true;
                case UltraGridAction.LastRowInBand: if (Rows.Count > 0) Rows[Rows.Count - 1].Activate(); return true;
                default: return false;
            }
        }

        internal UltraGridRow GetRow(DataGridViewRow row)
        {
            if (!_rows.TryGetValue(row, out var r)) _rows[row] = r = new UltraGridRow(this, row);
            return r;
        }

        internal UltraGridColumn GetColumn(DataGridViewColumn col)
        {
            if (!_columns.TryGetValue(col, out var c)) _columns[col] = c = new UltraGridColumn(this, col);
            return c;
        }

        internal void SortByCode(DataGridViewColumn col, SortIndicator sort)
        {
            if (DataSource == null || (sort != SortIndicator.Ascending && sort != SortIndicator.Descending)) return;
            _sortingByCode = true;
            try { Sort(col, sort == SortIndicator.Ascending ? ListSortDirection.Ascending : ListSortDirection.Descending); }
            finally { _sortingByCode = false; }
        }

        protected override void OnCurrentCellChanged(EventArgs e)
        {
            base.OnCurrentCellChanged(e);
            int ndx = CurrentRow?.Index ?? -1;
            if (CurrentCell == null) ndx = -1;
            if (ndx == _lastActiveRow) return;
            _lastActiveRow = ndx;
            if (ndx >= 0 && !CurrentRow.IsNewRow) AfterRowActivate?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnSorted(EventArgs e)
        {
            base.OnSorted(e);
            _rows.Clear();
            if (!_sortingByCode) AfterSortChange?.Invoke(this, new BandEventArgs(DisplayLayout.Bands[0]));
        }

        protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
        {
            var ce = new CancelEventArgs();
            BeforeEnterEditMode?.Invoke(this, ce);
            e.Cancel = ce.Cancel;
            base.OnCellBeginEdit(e);
        }

        protected override void OnUserDeletingRow(DataGridViewRowCancelEventArgs e)
        {
            var de = new BeforeRowsDeletedEventArgs(new[] { GetRow(e.Row) });
            BeforeRowsDeleted?.Invoke(this, de);
            e.Cancel = de.Cancel || (de.DisplayPromptMsg &&
                MessageBox.Show(FindForm(), "Zeile löschen?", "", MessageBoxButtons.YesNo) != DialogResult.Yes);
            base.OnUserDeletingRow(e);
        }

        protected override void OnCellContentClick(DataGridViewCellEventArgs e)
        {
            base.OnCellContentClick(e);
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && Columns[e.ColumnIndex] is DataGridViewButtonColumn)
                ClickCellButton?.Invoke(this, new CellEventArgs(GetRow(base.Rows[e.RowIndex]).Cells[Columns[e.ColumnIndex].Name]));
        }

        internal UIElement HitTestElement(Point pt)
        {
            var hit = HitTest(pt.X, pt.Y);
            if (hit.Type == DataGridViewHitTestType.ColumnHeader && hit.ColumnIndex >= 0)
                return new UIElement(GetColumn(Columns[hit.ColumnIndex]).Header);
            if ((hit.Type == DataGridViewHitTestType.Cell || hit.Type == DataGridViewHitTestType.RowHeader) && hit.RowIndex >= 0)
            {
                var row = GetRow(base.Rows[hit.RowIndex]);
                var cell = hit.ColumnIndex >= 0 ? row.Cells[Columns[hit.ColumnIndex].Name] : null;
                return new UIElement(row, row, cell);
            }
            return null;
        }
    }

    /// <summary>Layout of the grid: appearance, fit style, bands and the Override defaults.</summary>
    public class UltraGridLayout
    {
        // the record card (025/027)
        public UIElementBorderStyle BorderStyle { get; set; }
        public ScrollStyle ScrollStyle { get; set; }
        public TabNavigation TabNavigation { get; set; }
        public ViewStyle ViewStyle { get; set; }
        private readonly UltraGrid _grid;
        private AutoFitStyle _autoFitStyle;
        private Appearance _appearance = new Appearance();

        internal UltraGridLayout(UltraGrid grid)
        {
            _grid = grid;
            Override = new UltraGridOverride(this);
            Bands = new BandsCollection(new UltraGridBand(grid) { Override = new UltraGridOverride(this) });
            UIElement = new UIElement(grid.HitTestElement);
        }

        public UltraGridOverride Override { get; }
        public BandsCollection Bands { get; }
        public UIElement UIElement { get; }
        public int MaxColScrollRegions { get; set; }
        public int MaxRowScrollRegions { get; set; }
        public ScrollBounds ScrollBounds { get; set; }

        public Appearance Appearance
        {
            get => _appearance;
            set { _appearance = value ?? new Appearance(); _appearance.Changed += (s, e) => ApplyOverride(); ApplyOverride(); }
        }

        public AutoFitStyle AutoFitStyle
        {
            get => _autoFitStyle;
            set
            {
                _autoFitStyle = value;
                _grid.AutoSizeColumnsMode = value == AutoFitStyle.ResizeAllColumns ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
                if (value == AutoFitStyle.ExtendLastColumn)
                {
                    var last = _grid.Columns.GetLastColumn(DataGridViewElementStates.Visible, DataGridViewElementStates.None);
                    if (last != null) last.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                }
            }
        }

        /// <summary>Puts the Override settings on the DataGridView.</summary>
        internal void ApplyOverride()
        {
            var o = Override;
            _grid.ReadOnly = o.AllowUpdate == DefaultableBoolean.False;
            _grid.AllowUserToDeleteRows = o.AllowDelete == DefaultableBoolean.True;
            _grid.RowHeadersVisible = o.RowSelectors != DefaultableBoolean.False;
            _grid.MultiSelect = o.SelectTypeRow == SelectType.Extended || o.MaxSelectedRows > 1;
            _grid.AllowUserToResizeColumns = true;
            if (o.DefaultRowHeight > 0) _grid.RowTemplate.Height = Math.Max(o.DefaultRowHeight, o.MinRowHeight);
            if (!_appearance.ForeColor.IsEmpty) _grid.DefaultCellStyle.ForeColor = _appearance.ForeColor;
            var active = o.ActiveRowAppearance;
            if (active != null && !active.BackColor.IsEmpty)
            {
                _grid.DefaultCellStyle.SelectionBackColor = active.BackColor;
                _grid.DefaultCellStyle.SelectionForeColor = active.ForeColor.IsEmpty ? _grid.DefaultCellStyle.ForeColor : active.ForeColor;
            }
            foreach (DataGridViewColumn col in _grid.Columns)
                col.SortMode = o.HeaderClickAction == HeaderClickAction.SortMulti || o.HeaderClickAction == HeaderClickAction.SortSingle
                    ? DataGridViewColumnSortMode.Automatic : DataGridViewColumnSortMode.NotSortable;
        }
    }

    /// <summary>Default behaviour and appearances of bands, rows and cells.</summary>
    public class UltraGridOverride
    {
        // the record card (025/027)
        public UIElementBorderStyle BorderStyleCell { get; set; }
        public UIElementBorderStyle BorderStyleRow { get; set; }
        // the record card (025/027)
        public ColumnAutoSizeMode ColumnAutoSizeMode { get; set; }
        private readonly UltraGridLayout _layout;
        private Appearance _activeRowAppearance;
        private DefaultableBoolean _allowUpdate, _allowDelete, _rowSelectors;
        private HeaderClickAction _headerClickAction;
        private int _defaultRowHeight;

        internal UltraGridOverride(UltraGridLayout layout) { _layout = layout; }

        public AllowAddNew AllowAddNew { get; set; }
        public AllowColSwapping AllowColSwapping { get; set; }
        public DefaultableBoolean AllowDelete { get => _allowDelete; set { _allowDelete = value; _layout.ApplyOverride(); } }
        public DefaultableBoolean AllowGroupBy { get; set; }
        public AllowGroupMoving AllowGroupMoving { get; set; }
        public AllowGroupSwapping AllowGroupSwapping { get; set; }
        public DefaultableBoolean AllowRowFiltering { get; set; }
        public RowLayoutSizing AllowRowLayoutCellSizing { get; set; }
        public DefaultableBoolean AllowUpdate { get => _allowUpdate; set { _allowUpdate = value; _layout.ApplyOverride(); } }
        public Appearance CellAppearance { get; set; } = new Appearance();
        public Appearance CellButtonAppearance { get; set; } = new Appearance();
        public Appearance RowAppearance { get; set; } = new Appearance();
        public Appearance SelectedRowAppearance { get; set; } = new Appearance();
        public Appearance ActiveRowAppearance
        {
            get => _activeRowAppearance ?? (_activeRowAppearance = new Appearance());
            set { _activeRowAppearance = value; if (value != null) value.Changed += (s, e) => _layout.ApplyOverride(); _layout.ApplyOverride(); }
        }
        public ColumnSizingArea ColumnSizingArea { get; set; }
        public HeaderClickAction HeaderClickAction { get => _headerClickAction; set { _headerClickAction = value; _layout.ApplyOverride(); } }
        public DefaultableBoolean RowSelectors { get => _rowSelectors; set { _rowSelectors = value; _layout.ApplyOverride(); } }
        public HeaderStyle RowSelectorStyle { get; set; }
        public HeaderStyle HeaderStyle { get; set; }
        public RowSizing RowSizing { get; set; }
        public SelectType SelectTypeCell { get; set; }
        public SelectType SelectTypeCol { get; set; }
        public SelectType SelectTypeRow { get; set; }
        public CellClickAction CellClickAction { get; set; }
        public int MaxSelectedRows { get; set; }
        public int MinRowHeight { get; set; }
        public int DefaultRowHeight { get => _defaultRowHeight; set { _defaultRowHeight = value; _layout.ApplyOverride(); } }
    }

    public class BandsCollection : IEnumerable<UltraGridBand>
    {
        private readonly UltraGridBand[] _bands;
        internal BandsCollection(params UltraGridBand[] bands) { _bands = bands; }
        public UltraGridBand this[int index] => _bands[index];
        public int Count => _bands.Length;
        public IEnumerator<UltraGridBand> GetEnumerator() => ((IEnumerable<UltraGridBand>)_bands).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>The (single) level of rows of the bound list and its columns.</summary>
    public class UltraGridBand
    {
        // the record card (025/027)
        public UltraGridOverride Override { get; set; }
        public bool ColHeadersVisible { get; set; } = true;
        private readonly UltraGrid _grid;
        internal UltraGridBand(UltraGrid grid) { _grid = grid; }
        public ColumnsCollection Columns => new ColumnsCollection(_grid);
        public int Index => 0;
    }

    public class ColumnsCollection : IEnumerable<UltraGridColumn>
    {
        private readonly UltraGrid _grid;
        internal ColumnsCollection(UltraGrid grid) { _grid = grid; }

        public int Count => _grid.Columns.Count;
        public UltraGridColumn this[int index] => _grid.GetColumn(_grid.Columns[index]);
        public UltraGridColumn this[string key]
        {
            get
            {
                var col = Find(key);
                if (col == null) throw new ArgumentException("Key not found: " + key, nameof(key));
                return _grid.GetColumn(col);
            }
        }

        public bool Exists(string key) => Find(key) != null;

        private DataGridViewColumn Find(string key)
        {
            return _grid.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => string.Equals(c.Name, key, StringComparison.OrdinalIgnoreCase));
        }

        public IEnumerator<UltraGridColumn> GetEnumerator() => _grid.Columns.Cast<DataGridViewColumn>().Select(_grid.GetColumn).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraGridColumn
    {
        // the record card (025/027)
        public Appearance CellButtonAppearance { get; set; } = new Appearance();
        // DataGridView takes no width below 2, nor below its column's MinimumWidth (the card pins its dummy column to 1)
        public int MinWidth { get => Column.MinimumWidth; set => Column.MinimumWidth = Math.Max(2, value); }
        private int _maxWidth;
        public int MaxWidth { get => _maxWidth; set => _maxWidth = Math.Max(2, value); }
        public bool LockedWidth { get => Column.Resizable == DataGridViewTriState.False; set => Column.Resizable = value ? DataGridViewTriState.False : DataGridViewTriState.NotSet; }
        public ColumnStyle Style { get; set; }
        public ButtonDisplayStyle ButtonDisplayStyle { get; set; }
        // the sync manager (027 SynchronControl): only AllowEdit lets the cells be typed in
        private Activation _cellActivation;
        public Activation CellActivation { get => _cellActivation; set { _cellActivation = value; Column.ReadOnly = value != Activation.AllowEdit; } }
        private readonly UltraGrid _grid;
        internal readonly DataGridViewColumn Column;
        private Appearance _cellAppearance;

        internal UltraGridColumn(UltraGrid grid, DataGridViewColumn column)
        {
            _grid = grid;
            Column = column;
            Header = new ColumnHeader(this);
            CellAppearance = new Appearance();
        }

        public string Key => Column.Name;
        public ColumnHeader Header { get; }
        public bool Hidden { get => !Column.Visible; set => Column.Visible = !value; }
        public int Width { get => Column.Width; set => Column.Width = Math.Max(Column.MinimumWidth, value); }
        public string Format { get => Column.DefaultCellStyle.Format; set => Column.DefaultCellStyle.Format = value; }
        public Type DataType => Column.ValueType ?? typeof(string);
        public string MaskInput { get; set; }
        public MaskMode MaskDisplayMode { get; set; }
        public int Index => Column.Index;

        public Appearance CellAppearance
        {
            get => _cellAppearance;
            set
            {
                _cellAppearance = value ?? new Appearance();
                _cellAppearance.Changed += (s, e) => ApplyAppearance();
                ApplyAppearance();
            }
        }

        private void ApplyAppearance()
        {
            var style = Column.DefaultCellStyle;
            switch (_cellAppearance.TextHAlign)
            {
                case HAlign.Left: style.Alignment = DataGridViewContentAlignment.MiddleLeft; break;
                case HAlign.Center: style.Alignment = DataGridViewContentAlignment.MiddleCenter; break;
                case HAlign.Right: style.Alignment = DataGridViewContentAlignment.MiddleRight; break;
            }
            if (!_cellAppearance.BackColor.IsEmpty) style.BackColor = _cellAppearance.BackColor;
            if (!_cellAppearance.ForeColor.IsEmpty) style.ForeColor = _cellAppearance.ForeColor;
        }

        public SortIndicator SortIndicator
        {
            get
            {
                if (_grid.SortedColumn != Column) return SortIndicator.None;
                return _grid.SortOrder == SortOrder.Descending ? SortIndicator.Descending : _grid.SortOrder == SortOrder.Ascending ? SortIndicator.Ascending : SortIndicator.None;
            }
            set => _grid.SortByCode(Column, value);
        }

        public void PerformAutoResize(PerformAutoSizeType type)
        {
            if (_grid.Columns.Contains(Column))
                _grid.AutoResizeColumn(Column.Index, type == PerformAutoSizeType.AllRowsInBand ? DataGridViewAutoSizeColumnMode.AllCells : DataGridViewAutoSizeColumnMode.DisplayedCells);
        }
    }

    public class ColumnHeader : ISelectableItem
    {
        private readonly UltraGridColumn _column;
        internal ColumnHeader(UltraGridColumn column) { _column = column; }
        public UltraGridColumn Column => _column;
        public string Caption { get => _column.Column.HeaderText; set => _column.Column.HeaderText = value; }
        /// <summary>Position among the columns as shown (0 = first).</summary>
        public int VisiblePosition
        {
            get => _column.Column.DisplayIndex;
            set
            {
                var grid = _column.Column.DataGridView;
                _column.Column.DisplayIndex = grid == null ? value : Math.Max(0, Math.Min(value, grid.Columns.Count - 1));
            }
        }
        public bool Selected { get => _column.Column.Selected; set => _column.Column.Selected = value; }
    }

    public class RowsCollection : IEnumerable<UltraGridRow>
    {
        private readonly UltraGrid _grid;
        internal RowsCollection(UltraGrid grid) { _grid = grid; }
        private IEnumerable<DataGridViewRow> DataRows => ((DataGridView)_grid).Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow);
        public int Count => DataRows.Count();
        public UltraGridRow this[int index] => _grid.GetRow(((DataGridView)_grid).Rows[index]);
        public UltraGridRow GetRowWithListIndex(int listIndex) => listIndex >= 0 && listIndex < Count ? this[listIndex] : null;
        public IEnumerator<UltraGridRow> GetEnumerator() => DataRows.Select(_grid.GetRow).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraGridRow : ISelectableItem
    {
        // the record card (025/027)
        public bool Delete(bool displayPrompt) => Delete();
        // the record card (025/027)
        public bool Delete() { if (Row.DataGridView == null || Row.IsNewRow) return false; Row.DataGridView.Rows.Remove(Row); return true; }
        private readonly UltraGrid _grid;
        internal readonly DataGridViewRow Row;

        internal UltraGridRow(UltraGrid grid, DataGridViewRow row) { _grid = grid; Row = row; }

        /// <summary>Position of the row's object in the bound list.</summary>
        public int ListIndex => Row.Index;
        public int Index => Row.Index;
        public object ListObject => Row.DataBoundItem;
        public bool Hidden { get => !Row.Visible; set => Row.Visible = !value; }
        public bool Selected { get => Row.Selected; set => Row.Selected = value; }
        public CellsCollection Cells => new CellsCollection(this, _grid);

        /// <summary>Makes the row the active one (first shown cell current).</summary>
        public bool Activate()
        {
            var cell = Row.Cells.Cast<DataGridViewCell>().Where(c => c.Visible).OrderBy(c => c.OwningColumn.DisplayIndex).FirstOrDefault();
            if (cell == null) return false;
            _grid.CurrentCell = cell;
            Row.Selected = true;
            return true;
        }
    }

    public class CellsCollection : IEnumerable<UltraGridCell>
    {
        private readonly UltraGridRow _row;
        private readonly UltraGrid _grid;
        internal CellsCollection(UltraGridRow row, UltraGrid grid) { _row = row; _grid = grid; }
        public UltraGridCell this[string key] => new UltraGridCell(_row, new ColumnsCollection(_grid)[key]);
        public UltraGridCell this[int index] => new UltraGridCell(_row, new ColumnsCollection(_grid)[index]);
        public int Count => _grid.Columns.Count;
        public IEnumerator<UltraGridCell> GetEnumerator() => new ColumnsCollection(_grid).Select(c => new UltraGridCell(_row, c)).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraGridCell
    {
        // the record card (025/027)
        public string ToolTipText { get; set; }
        public bool DataChanged { get; set; }
        internal UltraGridCell(UltraGridRow row, UltraGridColumn column) { Row = row; Column = column; }
        public UltraGridRow Row { get; }
        public UltraGridColumn Column { get; }
        private DataGridViewCell Cell => Row.Row.Cells[Column.Column.Index];
        public object Value { get => Cell.Value; set => Cell.Value = value; }
        public string Text => Cell.FormattedValue?.ToString() ?? Convert.ToString(Cell.Value);
        public bool CanEnterEditMode() => !Cell.ReadOnly && Column.Column.DataGridView?.ReadOnly == false;
    }
}
