/*
 * Builds a read-only WPF DataGrid in code for one search ResultTable and backs it with a DataTable
 * whose columns mirror that table's ResultColumns. The constructor creates the grid and binds its
 * items and scroll settings to this view model. It then assigns ResultTable, which rebuilds the
 * grid columns and the DataTable columns together, sorted by Order. Changes to the grid's
 * selection, data context and item collection all run RefreshCount, which updates SelectedCount
 * and TotalCount and raises SelectedCountChanged. ClearResults empties the rows and resets both
 * counters.
 */
using System;
using System.Collections.Specialized;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Caliburn.Micro;
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.SharedUI.Converters;
using CynoDor.Developer;
using MahApps.Metro.Controls;
using ColumnBase = CynoDor.Project.Management.Shared.Types.Search.ColumnBase;

namespace CynoDor.ProjectX.Search.ViewModels
{
    public class ResultTableControlViewModel : ViewAware, IDisposable
    {
        /// <summary>
        /// Takes the property name from the lambda's body, so it works only with a direct member
        /// access such as n =&gt; n.Title; any other expression shape fails the cast to
        /// MemberExpression.
        /// </summary>
        private void OnPropertyChanged<TProperty>(System.Linq.Expressions.Expression<Func<ResultTableControlViewModel, TProperty>> property) => NotifyOfPropertyChange(((System.Linq.Expressions.MemberExpression)property.Body).Member.Name);

        private bool _canContentScroll = true;
        public bool CanContentScroll
        {
            get { return _canContentScroll; }
            set
            {
                if (_canContentScroll == value) return;
                _canContentScroll = value;
                OnPropertyChanged(n => n.CanContentScroll);
            }
        }
        private ScrollBarVisibility _verticalScrollBarVisibilityProperty = ScrollBarVisibility.Auto;
        public ScrollBarVisibility VerticalScrollBarVisibilityProperty
        {
            get { return _verticalScrollBarVisibilityProperty; }
            set
            {
                if (_verticalScrollBarVisibilityProperty == value) return;
                _verticalScrollBarVisibilityProperty = value;
                OnPropertyChanged(n => n.VerticalScrollBarVisibilityProperty);
            }
        }
        private ResultColumn _primaryKeyColumn;
        public ResultColumn PrimaryKeyColumn
        {
            get { return _primaryKeyColumn; }
            set
            {
                if (Equals(_primaryKeyColumn, value)) return;
                _primaryKeyColumn = value;
                OnPropertyChanged(n => n.PrimaryKeyColumn);
            }
        }

        private string _lastQuery = string.Empty;
        public string LastQuery
        {
            get { return _lastQuery; }
            set
            {
                if (string.Equals(_lastQuery, value, StringComparison.Ordinal)) return;
                _lastQuery = value;
                OnPropertyChanged(n => n.LastQuery);
            }
        }

        private DataGrid _resultCtrl;
        public DataGrid ResultCtrl
        {
            get { return _resultCtrl; }
            set
            {
                if (Equals(_resultCtrl, value)) return;
                _resultCtrl = value;
                OnPropertyChanged(n => n.ResultCtrl);
            }
        }

        private int _totalCount;
        public int TotalCount
        {
            get { return _totalCount; }
            set
            {
                if (_totalCount == value) return;
                _totalCount = value;
                // CanShow is derived from TotalCount and has no setter, so its change is raised
                // here; a move from 0 to 3 flips CanShow from false to true.
                OnPropertyChanged(n => n.CanShow);
                OnPropertyChanged(n => n.TotalCount);
            }
        }

        private string _title = string.Empty;
        public string Title
        {
            get { return _title; }
            set
            {
                if (string.Equals(_title, value, StringComparison.Ordinal)) return;
                _title = value;
                OnPropertyChanged(n => n.Title);
            }
        }

        private DataTable _searchDataTable = new DataTable();
        public DataTable SearchDataTable
        {
            get { return _searchDataTable; }
            set
            {
                if (Equals(_searchDataTable, value)) return;
                _searchDataTable = value;
                OnPropertyChanged(n => n.SearchDataTable);
            }
        }

        private ResultTable _resultTable;
        public ResultTable ResultTable
        {
            get
            {
                return _resultTable;
            }
            set
            {
                if (Equals(_resultTable, value)) return;
                _resultTable = value;
                OnPropertyChanged(n => n.ResultTable);
                // Runs after the change notification, so listeners see the new ResultTable before
                // its columns are rebuilt.
                OnResultTableChanged();
            }
        }

        private int _selectedCount;
        public int SelectedCount
        {
            get
            {
                return _selectedCount;
            }

            set
            {
                if (_selectedCount == value) return;
                _selectedCount = value;
                OnPropertyChanged(n => n.SelectedCount);
                // Raises the event only on a real change, because the equality check above returns
                // first.
                OnSelectedCountChanged();
            }
        }

        public bool CanShow
        {
            get
            {
                return TotalCount > 0;
            }
        }

        private bool _isLoading;
        public bool IsLoading
        {
            get => _isLoading;
            set
            {
                if (_isLoading == value) return;
                _isLoading = value;
                OnPropertyChanged(n => n.IsLoading);
            }
        }
        public ResultTableControlViewModel(FrameworkElement rtCtrl, ResultTable resultTable, bool multiResult)
        {
            // The label is shown when it is marked visible or when several results are displayed;
            // with LabelVisible false and multiResult false, Title becomes null.
            Title = (resultTable.LabelVisible || multiResult) ? resultTable.Label : null;

            SearchDataTable = new DataTable();
            // DataContext is this view model, so the string-path bindings below resolve against
            // its properties.
            ResultCtrl = new DataGrid
            {
                AutoGenerateColumns = false,
                CanUserAddRows = false,
                CanUserDeleteRows = false,
                CanUserResizeRows = false,
                IsReadOnly = true,
                EnableRowVirtualization = true,
                DataContext = this
            };
            // Binding to a DataTable makes each row a DataRowView, so a column binding path equal
            // to a DataColumn name reads that column's value.
            ResultCtrl.SetBinding(ItemsControl.ItemsSourceProperty, "SearchDataTable");
            ResultCtrl.SetBinding(ScrollViewer.CanContentScrollProperty, "CanContentScroll");
            ResultCtrl.SetBinding(ScrollViewer.VerticalScrollBarVisibilityProperty, "VerticalScrollBarVisibilityProperty");

            // Set only after the grid exists, because OnResultTableChanged returns early while
            // ResultCtrl is null.
            ResultTable = resultTable;
            ResultCtrl.SelectionChanged += (a, b) => RefreshCount();
            ResultCtrl.DataContextChanged += (a, b) => RefreshCount();
            // Watching the item collection keeps the counts current when rows are added or
            // removed, not only when the selection changes.
            var lstItems = (CollectionView)CollectionViewSource.GetDefaultView(ResultCtrl.Items);
            ((INotifyCollectionChanged)lstItems).CollectionChanged += (a, b) => RefreshCount();
            rtCtrl.DataContext = this;
        }

        /// <summary>
        /// Picks the grid column type from the column's data type, then adds a DataColumn with the
        /// same name so the binding path matches. If several columns are marked as primary key, the
        /// last one added wins.
        /// </summary>
        private void AddColumn(ResultColumn column, DataGrid grid)
        {
            // Type.GetTypeCode returns TypeCode.Empty for a null type, which falls to the text
            // column.
            switch (Type.GetTypeCode(column.DataType))
            {
                case TypeCode.Boolean:
                    // Three-state lets a null value appear as an indeterminate box instead of
                    // being forced to true or false.
                    var cbcColumn = new DataGridCheckBoxColumn
                    {
                        Header = column.Label,
                        Binding = new Binding(column.Name),
                        IsThreeState = true,
                        Visibility = column.Visible ? Visibility.Visible : Visibility.Hidden

                    };
                    grid.Columns.Add(cbcColumn);
                    break;
                // Only these four numeric types get a numeric column; a long or short column falls
                // to the default text column.
                case TypeCode.Int32:
                case TypeCode.Single:
                case TypeCode.Double:
                case TypeCode.Decimal:
                    var nudcColumn = new DataGridNumericUpDownColumn
                    {
                        Header = column.Label,
                        HideUpDownButtons = true,
                        StringFormat = column.Format,
                        Binding = new Binding(column.Name),
                        Visibility = column.Visible ? Visibility.Visible : Visibility.Hidden
                    };
                    grid.Columns.Add(nudcColumn);
                    break;
                default:
                    var tcColumn = new DataGridTextColumn
                    {
                        Header = column.Label
                    };
                    var binding = new Binding(column.Name);
                    // The converter is attached only when a format is given; otherwise the value
                    // is shown as plain text.
                    if (column.Format.IsNotEmpty())
                    {
                        binding.Converter = StringFormatConverter.Instance;
                        // The culture is captured when the column is built, so a later change to
                        // the thread culture does not affect this column.
                        binding.ConverterCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
                        binding.ConverterParameter = column.Format;
                    }
                    tcColumn.Binding = binding;
                    tcColumn.Visibility = column.Visible ? Visibility.Visible : Visibility.Hidden;
                    grid.Columns.Add(tcColumn);
                    break;
            }
            //Append Column to Table
            var newdc = new DataColumn(column.Name, column.DataType);
            // The DataColumn name must equal the binding path set above, or the cell would bind to
            // nothing.
            SearchDataTable.Columns.Add(newdc);
            if (column.IsPrimaryKey)
            {
                PrimaryKeyColumn = column;
            }
        }

        /// <summary>
        /// Keeps the columns and removes only the rows. Setting SelectedCount to 0 raises
        /// SelectedCountChanged when the count was not already 0.
        /// </summary>
        public void ClearResults()
        {
            SearchDataTable.Rows.Clear();
            LastQuery = "";
            SelectedCount = 0;
            TotalCount = 0;
            // The table instance is unchanged, so the setter would not notify; the name is raised
            // directly to make bindings refresh.
            NotifyOfPropertyChange("SearchDataTable");
        }

        private void OnResultTableChanged()
        {
            // With no grid, neither column set is touched.
            if (ResultCtrl.IsNull()) return;

            ResultCtrl.Columns.Clear();
            // Both column sets are cleared before the null check on ResultTable, so assigning null
            // leaves an empty grid and an empty table.
            SearchDataTable.Columns.Clear();

            if (ResultTable.IsNull()) return;

            // OrderBy is stable, so columns that share an Order value keep their original relative
            // order.
            foreach (var column in ResultTable.ResultColumns.OrderBy(c => c.Order))
            {
                AddColumn(column, ResultCtrl);
            }
        }

        public event SelectedCountChangedEventHandler SelectedCountChanged;
        private void OnSelectedCountChanged()
        {
            // Handlers receive the count that has just been stored.
            if (SelectedCountChanged != null)
                SelectedCountChanged(SelectedCount);
        }

        /// <summary>
        /// When no rows are selected, SelectedCount falls back to the full row count: with 10 rows
        /// and none selected it becomes 10, with 3 selected it becomes 3.
        /// </summary>
        private void RefreshCount()
        {
            try
            {
                if (ResultCtrl.IsNull()) return;

                var selectedOnlyCount = ResultCtrl.SelectedItems.Count;
                // SelectedCount is set before TotalCount, so SelectedCountChanged handlers still
                // see the previous TotalCount.
                SelectedCount = selectedOnlyCount != 0 ? selectedOnlyCount : ResultCtrl.Items.Count;
                TotalCount = ResultCtrl.Items.Count;
            }
            catch (Exception ex)
            {
                // The exception is passed to the message display and not rethrown, so it does not
                // leave the event handler that called this method.
                Globals.InfoDev.Message.Show(ex);
            }
        }

        public void Dispose()
        {
            // A repeat call returns here once the grid reference has been cleared.
            if (ResultCtrl == null) return;

            ResultCtrl.SelectionChanged -= (a, b) => RefreshCount();
            ResultCtrl.DataContextChanged -= (a, b) => RefreshCount();

            // With the reference cleared, RefreshCount and OnResultTableChanged return early
            // through their null checks.
            ResultCtrl = null;
        }
    }
}
