/*
 * Wraps an UltraGrid in a user control that does not change data itself: clicks, keys,
 * context-menu items and the add button become AddEvent, EditEvent, DeleteEvent,
 * IndexSelectedEvent and AfterRowSelect notifications carrying the row's ListIndex, the active
 * column key or the bound table's name. When the grid raises InitializeLayout,
 * GridInitializeLayout uses ColumnsList to choose, order and caption the visible columns,
 * right-aligns numeric and date columns, restores the remembered sort column and indicator, and
 * reapplies column widths saved through RememberColSize into the `_values` key/value store. The
 * AllowNew, AllowEdit and AllowDelete flags are kept in step with the menu items, the add button
 * and the grid's own add and delete switches by InitVisibleLayout. Every grid, menu and button
 * handler except GridClickCellButton catches its exceptions and shows them through Message.Show.
 */
namespace CynoDor.Win.Controls
{
    using CynoDor;
    using CynoDor.Fehler;
    using CynoDor.Win.Controls;
    using Infragistics.Shared;
    using Infragistics.Win;
    using Infragistics.Win.UltraWinGrid;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Data.Common;
    using System.Runtime.CompilerServices;
    using Appearance = Infragistics.Win.Appearance;
    using ColumnHeader = Infragistics.Win.UltraWinGrid.ColumnHeader;
    using Message = CynoDor.Fehler.Message;

    public partial class BaseGrid : UserControl
    {
        // Fields
        private string _activeColumnKey;
        /// <summary>
        /// Set by GridMouseDown only when the press lands on a row cell and not on a header or
        /// empty space; GridDoubleClick reads it so that double-clicking a header does not raise
        /// EditEvent.
        /// </summary>
        private bool _mouseOverRow;
        /// <summary>
        /// Font and fore color applied to the grid in GridInitializeLayout; only the two-argument
        /// constructor sets them.
        /// </summary>
        private Font _grdFont;
        private Color _grdForeColor;
        /// <summary>
        /// Key/value store behind SaveValue and GetValue; column widths are kept under keys of the
        /// form "COL" + column key.
        /// </summary>
        private Hashtable _values;
        /// <summary>
        /// Column whose cell value ActivateRow compares with the requested row id.
        /// </summary>
        private string _HiddenColName;
        private bool _allowNew;
        private bool _allowDelete;
        private bool _allowEdit;
        /// <summary>
        /// Columns to show, in order; when null, GridInitializeLayout leaves column visibility
        /// untouched.
        /// </summary>
        private List<Column> _ColumnsList;
        private int _AktIndex;
        /// <summary>
        /// Keys of the two columns that GridInitializeLayout never hides when it applies
        /// ColumnsList.
        /// </summary>
        private const string ColDummy = "_dummy1";
        private const string ColIco = "Ico";
        /// <summary>
        /// Last known sort state; GridAfterSortChange writes it and SetSortIndicator reapplies it
        /// after the layout is rebuilt.
        /// </summary>
        private SortIndicator _sortIndicator;
        private string _sortColKey;
        /// <summary>
        /// Column keys that may enter edit mode; an empty list means no cell is editable.
        /// </summary>
        private List<string> _editableCols;
        /// <summary>
        /// Backing delegates for the custom events; each one stays null until a handler subscribes,
        /// so every raise checks it for null first.
        /// </summary>
        private AddEventEventHandler AddEventEvent;
        private EditEventEventHandler EditEventEvent;
        private DeleteEventEventHandler DeleteEventEvent;
        private IndexSelectedEventEventHandler IndexSelectedEventEvent;
        private ClickCellButtonEventHandler ClickCellButtonEvent;
        private AfterRowSelectEventHandler AfterRowSelectEvent;
        private InitializeLayoutActiveRowEventHandler InitializeLayoutActiveRowEvent;

        // Methods
        public BaseGrid()
        {
            // Defaults allow new, edit and delete, so the menu items and add button set up by the
            // designer code stay visible until InitCtlLayout or the Allow properties change them.
            this._values = new Hashtable();
            this._allowNew = true;
            this._allowDelete = true;
            this._allowEdit = true;
            this._editableCols = new List<string>();
            this.InitializeComponent();
        }

        public BaseGrid(Font grdFont, Color grdForeColor)
        {
            this._values = new Hashtable();
            this._allowNew = true;
            this._allowDelete = true;
            this._allowEdit = true;
            this._editableCols = new List<string>();
            this._grdFont = grdFont;
            this._grdForeColor = grdForeColor;
            this.InitializeComponent();
            // Only this constructor positions the add button; the parameterless one leaves it
            // where InitializeComponent placed it.
            this.InitDockStyle();
        }

        /// <summary>
        /// Docks the grid to fill when this control already fills its parent, then places the add
        /// button 2 pixels in from the grid's top-left corner.
        /// </summary>
        private void InitDockStyle()
        {
            if (this.Dock == DockStyle.Fill)
            {
                this.Grid.Dock = DockStyle.Fill;
            }
            this.ButtonAdd.Left = checked(this.Grid.Left + 2);
            this.ButtonAdd.Top = checked(this.Grid.Top + 2);
        }

        /// <summary>
        /// Takes "hide" flags and stores their negation, so InitCtlLayout(true, false, false)
        /// leaves edit and delete available and removes every way to add.
        /// </summary>
        public void InitCtlLayout(bool hideNew, bool hideDelete, bool hideEdit)
        {
            this._allowNew = !hideNew;
            this._allowEdit = !hideEdit;
            this._allowDelete = !hideDelete;
            this.InitVisibleLayout();
        }

        /// <summary>
        /// Syncs the UI with the three flags: AllowNew drives the New menu item, the add button and
        /// the grid's AllowAddNew; AllowDelete drives the Delete item and the grid's AllowDelete;
        /// AllowEdit only shows or hides the Edit item.
        /// </summary>
        private void InitVisibleLayout()
        {
            this.TsmNew.Visible = this._allowNew;
            this.ButtonAdd.Visible = this._allowNew;
            if (!this._allowNew)
            {
                this.Grid.DisplayLayout.Override.AllowAddNew = AllowAddNew.No;
            }
            else
            {
                this.Grid.DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes;
            }
            this.TsmEdit.Visible = this._allowEdit;
            this.TsmDelete.Visible = this._allowDelete;
            if (this._allowDelete)
            {
                this.Grid.DisplayLayout.Override.AllowDelete = DefaultableBoolean.True;
            }
            else
            {
                this.Grid.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False;
            }
        }

        /// <summary>
        /// Unlike the private overload, this one docks the control itself and only when asked; the
        /// add button is repositioned either way.
        /// </summary>
        public void InitDockStyle(bool fill)
        {
            if (fill)
            {
                this.Dock = DockStyle.Fill;
            }
            this.ButtonAdd.Left = checked(this.Grid.Left + 2);
            this.ButtonAdd.Top = checked(this.Grid.Top + 2);
        }

        /// <summary>
        /// Clears the column's Format so that the input mask controls both entry and display;
        /// colName must be a column of band 0.
        /// </summary>
        public void InitGridMask(string colName, string maskFormatString)
        {
            this.Grid.DisplayLayout.Bands[0].Columns[colName].Format = "";
            this.Grid.DisplayLayout.Bands[0].Columns[colName].MaskInput = maskFormatString;
            this.Grid.DisplayLayout.Bands[0].Columns[colName].MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludePromptChars;
        }

        // Properties
        public string HiddenColName
        {
            get
            {
                return this._HiddenColName;
            }
            set
            {
                this._HiddenColName = value;
            }
        }

        /// <summary>
        /// Exposes the constant key of a column that is kept visible when ColumnsList is applied.
        /// </summary>
        public string ColNameDummy
        {
            get
            {
                return ColDummy;
            }
        }

        public string ColNameIcon
        {
            get
            {
                return ColIco;
            }
        }

        public bool AllowNew
        {
            get
            {
                return this._allowNew;
            }
            // Setting any of the three Allow properties reapplies all three flags to the UI
            // through InitVisibleLayout.
            set
            {
                this._allowNew = value;
                this.InitVisibleLayout();
            }
        }

        public bool AllowDelete
        {
            get
            {
                return this._allowDelete;
            }
            set
            {
                this._allowDelete = value;
                this.InitVisibleLayout();
            }
        }

        public bool AllowEdit
        {
            get
            {
                return this._allowEdit;
            }
            set
            {
                this._allowEdit = value;
                this.InitVisibleLayout();
            }
        }

        public List<Column> ColumnsList
        {
            get
            {
                return this._ColumnsList;
            }
            set
            {
                this._ColumnsList = value;
            }
        }

        public int AktIndex
        {
            get
            {
                return this._AktIndex;
            }
            set
            {
                this._AktIndex = value;
            }
        }

        public SortIndicator SortIndicator
        {
            get
            {
                return this._sortIndicator;
            }
            // Reapplies the indicator only when the value actually changes, so assigning the
            // current value does nothing to the grid.
            set
            {
                if (this._sortIndicator != value)
                {
                    this._sortIndicator = value;
                    this.SetSortIndicator();
                }
            }
        }

        public string SortColKey
        {
            get
            {
                return this._sortColKey;
            }
            set
            {
                // CompareString here is the Visual Basic comparison, which treats null and "" as
                // equal, so switching between them neither stores the new value nor reapplies the
                // indicator.
                if (Operators.CompareString(this._sortColKey, value, false) != 0)
                {
                    this._sortColKey = value;
                    this.SetSortIndicator();
                }
            }
        }

        public DataTable DataSource
        {
            // The cast requires the grid to be bound to a DataTable; any other data source makes
            // the getter throw.
            get { return (DataTable)this.Grid.DataSource; }
            set { this.Grid.DataSource = value; }
        }

        public List<string> EditableCols
        {
            get
            {
                return this._editableCols;
            }
            set
            {
                // Only assignment updates the grid's AllowUpdate: an empty list switches updates
                // off, any entries switch them on. Adding items to the list returned by the getter
                // does not change AllowUpdate.
                if (value.Count == 0)
                {
                    this.Grid.DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False;
                }
                else
                {
                    this.Grid.DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True;
                }
                this._editableCols = value;
            }
        }

        // Event handlers
        private void GridAfterSortChange(object sender, BandEventArgs e)
        {
            try
            {
                // Walks every column of the band; when several carry an indicator, the last one in
                // column order wins. The fields are written directly, not through the properties,
                // so the grid's indicator is not set again here.
                ColumnEnumerator enumerator = e.Band.Columns.GetEnumerator();
                while (((DisposableObjectEnumeratorBase)enumerator).MoveNext())
                {
                    UltraGridColumn current = enumerator.Current;
                    if (current.SortIndicator != SortIndicator.None)
                    {
                        this._sortIndicator = current.SortIndicator;
                        this._sortColKey = current.Key;
                    }
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void GridBeforeRowsDeleted(object sender, BeforeRowsDeletedEventArgs e)
        {
            try
            {
                // Suppresses the grid's own confirmation prompt; deletion is left to DeleteEvent
                // subscribers.
                e.DisplayPromptMsg = false;
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void GridKeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // Enter and Space both request an edit of the active row.
                if ((e.KeyCode == Keys.Return) | (e.KeyCode == Keys.Return) | (e.KeyCode == Keys.Space))
                {
                    this.RaiseEditEvent();
                }
                else if (e.KeyCode == Keys.Delete)
                {
                    this.DeleteRow();
                    // Marks Delete as handled so the grid does not act on the key after
                    // DeleteEvent has been raised.
                    e.Handled = true;
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Does nothing without an active row. Otherwise it passes the row's ListIndex (its
        /// position in the bound list, not on screen), the active column key and the bound table's
        /// name to EditEvent. AllowEdit is not checked here.
        /// </summary>
        private void RaiseEditEvent()
        {
            try
            {
                if (this.Grid.ActiveRow != null)
                {
                    DataTable dataSource = (DataTable)this.Grid.DataSource;
                    // Without an active cell, the key recorded by the last GridMouseDown is
                    // reused; that method resets it to "" first, so a click outside any cell
                    // yields "".
                    if (this.Grid.ActiveCell != null)
                    {
                        this._activeColumnKey = this.Grid.ActiveCell.Column.Key;
                    }
                    EditEventEventHandler editEventEvent = this.EditEventEvent;
                    if (editEventEvent != null)
                    {
                        editEventEvent(this.Grid.ActiveRow.ListIndex, this._activeColumnKey, dataSource.TableName);
                    }
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void GridBeforeEnterEditMode(object sender, CancelEventArgs e)
        {
            try
            {
                // Edit mode is allowed only when the active cell's column is listed in
                // EditableCols; every other case leaves edit mode and cancels, so an empty list
                // blocks editing everywhere.
                if ((this.EditableCols.Count != 0) && (this.Grid.ActiveCell != null))
                {
                    string key = this.Grid.ActiveCell.Column.Key;
                    if (this.EditableCols.Contains(key))
                    {
                        return;
                    }
                }
                this.Grid.PerformAction(UltraGridAction.ExitEditMode);
                e.Cancel = true;
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }

        }

        private void GridMouseDown(object sender, MouseEventArgs e)
        {
            bool flag = false;
            try
            {
                this._mouseOverRow = false;
                this._activeColumnKey = "";
                if (this.Grid.ActiveCell != null)
                {
                    this._activeColumnKey = this.Grid.ActiveCell.Column.Key;
                }
                // Hit-tests the press position; headers are excluded so that sorting clicks do not
                // activate rows or count as row presses.
                UIElement element = this.Grid.DisplayLayout.UIElement.ElementFromPoint(new Point(e.X, e.Y));
                if (((element != null) && (element.SelectableItem != null)) && !(element.SelectableItem is ColumnHeader))
                {
                    UltraGridRow context = (UltraGridRow)element.GetContext(typeof(UltraGridRow));
                    if (context != null)
                    {
                        this._mouseOverRow = true;
                        if (!this.Grid.Focused)
                        {
                            this.Focus();
                        }
                        // A press on an editable cell skips the activation logic below, leaving
                        // the grid free to start editing that cell.
                        if ((this.EditableCols.Count != 0) && (this.Grid.ActiveCell != null))
                        {
                            string key = this.Grid.ActiveCell.Column.Key;
                            if (this.EditableCols.Contains(key))
                            {
                                flag = true;
                            }
                        }
                        if (!flag)
                        {
                            switch (e.Button)
                            {
                                case MouseButtons.Right:
                                    // A right click activates the row under the pointer only when
                                    // it is not already active, so the context menu acts on the
                                    // clicked row.
                                    if ((this.Grid.ActiveRow == null) || (this.Grid.ActiveRow.ListIndex != context.ListIndex))
                                    {
                                        context.Activate();
                                    }
                                    break;

                                default:
                                    // A left or other press on the already active row, or with no
                                    // active row, clears and reactivates that row so that
                                    // GridAfterRowActivate fires again; if another row is active,
                                    // this code leaves activation to the grid.
                                    if ((this.Grid.ActiveRow == null) || (this.Grid.ActiveRow.ListIndex == context.ListIndex))
                                    {
                                        this.Grid.ActiveRow = null;
                                        context.Activate();
                                    }
                                    break;
                            }
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void GridDoubleClick(object sender, EventArgs e)
        {
            try
            {
                if (this._mouseOverRow)
                {
                    this.RaiseEditEvent();
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void GridAfterRowActivate(object sender, EventArgs e)
        {
            try
            {
                // Raises IndexSelectedEvent first, with the row's ListIndex and whether focus lies
                // inside this control, then AfterRowSelect with the row itself; nothing is raised
                // when the grid is unbound or has no active row.
                if ((this.Grid.DataSource != null) && (this.Grid.ActiveRow != null))
                {

                    IndexSelectedEventEventHandler indexSelectedEventEvent = this.IndexSelectedEventEvent;
                    if (indexSelectedEventEvent != null)
                    {
                        indexSelectedEventEvent(this.Grid.ActiveRow.ListIndex, this.ContainsFocus);
                    }
                    AfterRowSelectEventHandler afterRowSelectEvent = this.AfterRowSelectEvent;
                    if (afterRowSelectEvent != null)
                    {
                        afterRowSelectEvent(this.Grid.ActiveRow);
                    }
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void GridInitializeLayout(object sender, InitializeLayoutEventArgs e)
        {
            try
            {
                // With ColumnsList set, every band-0 column except the dummy and icon columns is
                // hidden first, then listed columns are shown again in list order. For a list
                // [Name, Date], Name gets visible position 0 and Date 1, each captioned with its
                // Alias, which falls back to Name when empty.
                if (this.ColumnsList.IsNotNull())
                {
                    ColumnEnumerator enumerator = this.Grid.DisplayLayout.Bands[0].Columns.GetEnumerator();
                    while (((DisposableObjectEnumeratorBase)enumerator).MoveNext())
                    {
                        UltraGridColumn current = enumerator.Current;
                        if (((Operators.CompareString(current.Key, "_dummy1", false) != 0) && (Operators.CompareString(current.Key, "Ico", false) != 0)))
                        {
                            current.Hidden = true;
                        }
                    }
                    int num = -1;
                    foreach (Column column in this.ColumnsList)
                    {
                        string name = column.Name.Trim();
                        // Names beginning with a double quote are skipped and stay hidden, and
                        // they do not use up a position number.
                        if (!name.StartsWith("\""))
                        {
                            if (this.Grid.DisplayLayout.Bands[0].Columns.Exists(name))
                            {
                                num = checked(num + 1);
                                this.Grid.DisplayLayout.Bands[0].Columns[name].Hidden = false;
                                this.Grid.DisplayLayout.Bands[0].Columns[name].Header.VisiblePosition = num;
                                this.Grid.DisplayLayout.Bands[0].Columns[name].Header.Caption = column.Alias;
                            }
                            else
                            {
                                string str = "";
                                if (this.DataSource != null)
                                {
                                    str = this.DataSource.TableName;
                                }
                                // A listed column missing from band 0 throws; the outer catch
                                // shows the message, and the sort, alignment, appearance and width
                                // steps that follow are skipped for this layout.
                                throw new Exception(string.Format("Die Spalte [{0}] ist in der Tabelle [{1}] nicht vorhanden.{2}Bitte kontaktieren Sie Ihren Administrator.", name, str, Environment.NewLine));
                            }
                        }
                    }
                }

                // Reapplies the sort indicator remembered from earlier sort changes, because a new
                // layout starts without it.
                SetSortIndicator();

                if (e.Layout.Bands[0].Columns.Exists("RowID"))
                {
                    e.Layout.Bands[0].Columns["Rowid"].Hidden = true;
                }
                ColumnEnumerator enumerator3 = e.Layout.Bands[0].Columns.GetEnumerator();
                while (((DisposableObjectEnumeratorBase)enumerator3).MoveNext())
                {
                    UltraGridColumn column3 = enumerator3.Current;
                    if (!column3.Hidden)
                    {
                        column3.PerformAutoResize(PerformAutoSizeType.VisibleRows);
                        string name = column3.DataType.Name;
                        // Columns whose type name is Int16, Int32, Integer, Double or Decimal are
                        // right-aligned and given a grouped number format; DateTime columns are
                        // only right-aligned; other types keep their defaults. Each visible column
                        // is auto-sized first.
                        if (((Operators.CompareString(name, "Int16", false) != 0) && (Operators.CompareString(name, "Int32", false) != 0)) && ((Operators.CompareString(name, "Integer", false) != 0) && (Operators.CompareString(name, "Double", false) != 0)) && (Operators.CompareString(name, "Decimal", false) != 0))
                        {
                            if (Operators.CompareString(name, "DateTime", false) == 0)
                            {
                                column3.CellAppearance.TextHAlign = HAlign.Right;
                            }
                            continue;
                        }
                        column3.CellAppearance.TextHAlign = HAlign.Right;
                        column3.Format = "####,####,####,###0.##########";
                    }
                }
                // Handlers of InitializeLayoutActiveRow receive a copy of the layout appearance
                // and a back color (default Window) by reference and may replace either before
                // they are applied to the active row.
                Appearance activeRowApp = (Appearance)e.Layout.Appearance.Clone();
                Color activeRowBackColor = SystemColors.Window;
                checked
                {
                    if (this.InitializeLayoutActiveRowEvent != null)
                    {
                        this.InitializeLayoutActiveRowEvent(ref activeRowApp, ref activeRowBackColor);
                    }
                    e.Layout.Override.ActiveRowAppearance = activeRowApp;
                    this.Grid.DisplayLayout.Override.ActiveRowAppearance.BackColor = activeRowBackColor;
                    this.Grid.Font = this._grdFont;
                    e.Layout.Appearance.ForeColor = this._grdForeColor;
                    e.Layout.Override.MinRowHeight = 5;
                    // The row height follows the font: a font 13 pixels high gives rows of 18
                    // pixels.
                    e.Layout.Override.DefaultRowHeight = (int)(this.Grid.Font.Height + 5);
                    ColumnEnumerator enumerator4 = e.Layout.Bands[0].Columns.GetEnumerator();
                    while (((DisposableObjectEnumeratorBase)enumerator4).MoveNext())
                    {
                        UltraGridColumn column5 = enumerator4.Current;
                        if (!column5.Hidden)
                        {
                            // GetValue returns null for a column with no saved width, which
                            // converts to 0 and keeps the auto-sized width. A saved width such as
                            // 120 is applied, and the auto-fit style switches so that only the
                            // last column stretches.
                            int num3 = Conversions.ToInteger(this.GetValue("COL" + column5.Key));
                            if (num3 != 0)
                            {
                                this.Grid.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn;
                                column5.Width = num3;
                            }
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void TsmNewClick(object sender, EventArgs e)
        {
            try
            {
                this.AddNewRow();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void TsmEditClick(object sender, EventArgs e)
        {
            try
            {
                this.RaiseEditEvent();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void TsmDeleteClick(object sender, EventArgs e)
        {
            try
            {
                this.DeleteRow();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        private void PictureButtonClick(object sender, EventArgs e)
        {
            try
            {
                this.AddNewRow();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Exception ex = exception;
                Message.Show(ex);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Forwards the grid's cell-button click unchanged; unlike the other handlers, it does not
        /// catch subscriber exceptions.
        /// </summary>
        private void GridClickCellButton(object sender, CellEventArgs e)
        {
            ClickCellButtonEventHandler clickCellButtonEvent = this.ClickCellButtonEvent;
            if (clickCellButtonEvent != null)
            {
                clickCellButtonEvent(RuntimeHelpers.GetObjectValue(sender), e);
            }
        }

        /// <summary>
        /// Raises DeleteEvent with the active row's ListIndex only when AllowDelete is set and a
        /// row is active; removing the row is left to subscribers.
        /// </summary>
        private void DeleteRow()
        {
            if (this.AllowDelete && (this.Grid.ActiveRow != null))
            {
                DeleteEventEventHandler deleteEventEvent = this.DeleteEventEvent;
                if (deleteEventEvent != null)
                {
                    deleteEventEvent(this.Grid.ActiveRow.ListIndex);
                }
            }
        }

        private void AddNewRow()
        {
            if (this.AllowNew)
            {
                // DataSource must be bound when AllowNew is set, since its table name is passed to
                // AddEvent as the selection name; callers catch the exception raised otherwise.
                string tableName = this.DataSource.TableName;
                AddEventEventHandler addEventEvent = this.AddEventEvent;
                if (addEventEvent != null)
                {
                    addEventEvent(tableName);
                }
            }
        }

        public void InitSortIndicator(string colName, SortIndicator sort)
        {
            // Acts only while no indicator is set, so a sort the user chose, recorded by
            // GridAfterSortChange, is kept. A null colName keeps the current SortColKey, and the
            // indicator is set to Ascending.
            if (this.SortIndicator == SortIndicator.None)
            {
                if (colName != null)
                {
                    this.SortColKey = colName;
                }
                this.SortIndicator = SortIndicator.Ascending;
                // The sort column is moved to visible position 1, so SortColKey must name a column
                // of band 0; with no key set, the first visible column is used.
                string key = this.SortColKey;
                if (key == null)
                {
                    ColumnEnumerator enumerator = this.Grid.DisplayLayout.Bands[0].Columns.GetEnumerator();
                    while (((DisposableObjectEnumeratorBase)enumerator).MoveNext())
                    {
                        if (!enumerator.Current.Hidden)
                        {
                            key = enumerator.Current.Key;
                            break;
                        }
                    }
                }
                if (key != null)
                {
                    this.Grid.DisplayLayout.Bands[0].Columns[key].Header.VisiblePosition = 1;
                }
            }
        }

        private void SetSortIndicator()
        {
            this.SetSortIndicator(this._sortIndicator);
        }

        /// <summary>
        /// Falls back to the first visible band-0 column when no sort key is stored; with no
        /// visible columns, nothing is marked.
        /// </summary>
        private void SetSortIndicator(SortIndicator sort)
        {
            string key = this._sortColKey;
            if (key == null)
            {
                ColumnEnumerator enumerator = this.Grid.DisplayLayout.Bands[0].Columns.GetEnumerator();
                while (((DisposableObjectEnumeratorBase)enumerator).MoveNext())
                {
                    UltraGridColumn current = enumerator.Current;
                    if (!current.Hidden)
                    {
                        key = current.Key;
                        break;
                    }
                }
            }
            if (key != null)
            {
                this.Grid.DisplayLayout.Bands[0].Columns[key].SortIndicator = sort;
            }
        }

        /// <summary>
        /// Scans the top-level rows in order and activates the first whose HiddenColName cell
        /// converts to rowID; with HiddenColName unset, or no match, nothing changes.
        /// </summary>
        public void ActivateRow(int rowID)
        {
            RowEnumerator enumerator = this.Grid.Rows.GetEnumerator();
            while (enumerator.MoveNext())
            {
                UltraGridRow current = enumerator.Current;
                if ((this.HiddenColName != null) && (Conversions.ToInteger(current.Cells[this.HiddenColName].Value) == rowID))
                {
                    current.Activate();
                    return;
                }
            }
        }

        /// <summary>
        /// Stores the current width of each visible band-0 column so that the next
        /// GridInitializeLayout can restore it.
        /// </summary>
        public void RememberColSize()
        {
            ColumnEnumerator enumerator = this.Grid.DisplayLayout.Bands[0].Columns.GetEnumerator();
            while (((DisposableObjectEnumeratorBase)enumerator).MoveNext())
            {
                UltraGridColumn current = enumerator.Current;
                if (!current.Hidden)
                {
                    this.SaveValue("COL" + current.Key, current.Width);
                }
            }
        }

        /// <summary>
        /// Replaces any existing entry, so saving the same key twice keeps only the latest value.
        /// </summary>
        public void SaveValue(string key, object value)
        {
            if (this._values.ContainsKey(key))
            {
                this._values.Remove(key);
            }
            this._values.Add(key, RuntimeHelpers.GetObjectValue(value));
        }

        /// <summary>
        /// Returns null for an unknown key rather than throwing.
        /// </summary>
        public object GetValue(string key)
        {
            object obj2;
            if (this._values.ContainsKey(key))
            {
                obj2 = this._values[key];
            }
            else
            {
                obj2 = null;
            }
            return obj2;
        }
    }
}
