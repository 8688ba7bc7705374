/*
 * Builds and drives the input for one search column. The constructor copies settings from the
 * SearchColumn, picks the comparison operator and builds a WPF control whose text binds back to
 * SearchTerm (or SearchTerm2 for ranges). Each term change is parsed to the column's data type,
 * wrapped in WhereClause objects and passed to SearchEngine.AddSearchTerm; DoSearch then raises
 * the Search event so a subscriber can run the query. The same instance feeds type-ahead
 * suggestions through GetItems and the drop-down list through SearchTermList. That list is loaded
 * lazily from the column query captured when the drop-down opens.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Media;
using Caliburn.Micro;
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.Project.Management.Shared.Extensions;
using CynoDor.ProjectX.Search.Controls;
using CynoDor.ProjectX.Search.Engine;
using CynoDor.ProjectX.Search.QueryBuilder.Clauses;
using CynoDor.SharedUI.AutoComplete.Providers;
using CynoDor.SharedUI.Converters;
using CynoDor.Wpf.Converter;
using CynoDor.ProjectX.ViewModels;
using CheckBox = CynoDor.SharedUI.Controls.CheckBox;
using ComparisonType = CynoDor.Project.Management.Shared.Types.Search.ComparisonType;

namespace CynoDor.ProjectX.Search.ViewModels
{
    /// <summary>
    /// One instance per SearchColumn. It acts both as binding source for its own generated controls
    /// and as their auto-complete data provider.
    /// </summary>
    public class SearchColumnControlViewModel : BaseViewModel, IAutoCompleteDataProvider, IDisposable
    {
        #region delegates

        /// <summary>
        /// Handler for Search; DoSearch passes true after term, operator or clear changes and false
        /// for an explicit search from the control.
        /// </summary>
        public delegate void SearchEventHandler(bool ifAnySearchTerm);

        #endregion

        #region events

        /// <summary>
        /// Raised only through DoSearch; handler exceptions are caught there and shown, so they
        /// never reach the input control.
        /// </summary>
        public event SearchEventHandler Search;

        #endregion

        #region properties

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _mLastQuery;
        /// <summary>
        /// Holds a query string; the code here only initialises it to empty and raises change
        /// notifications.
        /// </summary>
        public string LastQuery
        {
            get => _mLastQuery;
            set
            {
                if (string.Equals(_mLastQuery, value, StringComparison.Ordinal)) return;
                _mLastQuery = value;
                OnPropertyChanged(nameof(LastQuery));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _mLastDropDownQuery;

        /// <summary>
        /// Query text captured by OnDropDownOpened; it also raises SearchTermList so a bound
        /// drop-down re-reads its items.
        /// </summary>
        public string LastDropDownQuery
        {
            get => _mLastDropDownQuery;
            set
            {
                if (string.Equals(_mLastDropDownQuery, value, StringComparison.Ordinal)) return;
                _mLastDropDownQuery = value;
                OnPropertyChanged(nameof(SearchTermList));
                OnPropertyChanged(nameof(LastDropDownQuery));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SearchColumn _mColumn;
        /// <summary>
        /// Changing the column raises SearchTermList and ComparisonOperators because both are
        /// derived from it.
        /// </summary>
        public SearchColumn Column
        {
            get => _mColumn;
            set
            {
                if (Equals(_mColumn, value)) return;
                _mColumn = value;
                OnPropertyChanged(nameof(SearchTermList));
                OnPropertyChanged(nameof(ComparisonOperators));
                OnPropertyChanged(nameof(Column));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _mLabel;
        public string Label
        {
            get => _mLabel;
            set
            {
                if (string.Equals(_mLabel, value, StringComparison.Ordinal)) return;
                _mLabel = value;
                OnPropertyChanged(nameof(Label));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SearchEngine _mSearchEngine;
        /// <summary>
        /// Engine used for clauses, value lists and type-ahead; Dispose sets it to null.
        /// </summary>
        private SearchEngine SearchEngine
        {
            get => _mSearchEngine;
            set
            {
                if (Equals(_mSearchEngine, value)) return;
                _mSearchEngine = value;
                OnPropertyChanged(nameof(SearchTermList));
                OnPropertyChanged(nameof(SearchEngine));
            }
        }

        private string _searchTerm;

        /// <summary>
        /// Bound to the main control's text; the setter validates, stores, then records the clause.
        /// </summary>
        public string SearchTerm
        {
            get
            {
                return _searchTerm;
            }
            set
            {
                if (string.Equals(_searchTerm, value, StringComparison.Ordinal)) return;
                // Return value is discarded: the call only checks the input. A bad value throws
                // ArgumentException before the field changes, and the binding's
                // ValidatesOnExceptions turns that into a validation error. Equals is passed, so
                // string values are never wildcard-wrapped here.
                FormatSearchTerm(Column, ComparisonType.Equals, value);
                _searchTerm = value;
                OnPropertyChanged(nameof(SearchTerm));
                // The field is already updated, so AddSearchTerm inside this call reads the new
                // value.
                OnSearchTermChanged();
                _searchTerm = value;
                OnPropertyChanged(nameof(SearchTerm));
            }
        }

        private string _searchTerm2;

        /// <summary>
        /// Second bound term, used as the upper bound when the operator is Range; validated the
        /// same way as SearchTerm.
        /// </summary>
        public string SearchTerm2
        {
            get
            {
                return _searchTerm2;
            }
            set
            {
                if (string.Equals(_searchTerm2, value, StringComparison.Ordinal)) return;
                // Validation only; an invalid value throws and leaves SearchTerm2 unchanged.
                FormatSearchTerm(Column, ComparisonType.Equals, value);
                _searchTerm2 = value;
                OnPropertyChanged(nameof(SearchTerm2));
                OnSearchTerm2Changed();
            }
        }

        private List<object> _searchTermList;

        /// <summary>
        /// Items for the ComboBox drop-down; null means "load on next read".
        /// </summary>
        public List<object> SearchTermList
        {
            get
            {
                // Lazy load: a null field is rebuilt from GetSearchTerms. With the async binding
                // set up in GetSearchControl, this read runs off the UI thread, so the engine call
                // happens there too.
                return _searchTermList ?? (_searchTermList = GetSearchTerms().ToList());
            }
            set
            {
                if (Equals(_searchTermList, value)) return;
                _searchTermList = value;
                OnPropertyChanged(nameof(SearchTermList));
            }
        }

        private ComparisonTypeViewModel _comparisonOperator;

        /// <summary>
        /// Selected operator; it starts from col.SearchOperator and is later updated from the
        /// ComparisonOperators view's current item.
        /// </summary>
        public ComparisonTypeViewModel ComparisonOperator
        {
            get
            {
                return _comparisonOperator;
            }
            set
            {
                if (Equals(_comparisonOperator, value)) return;
                _comparisonOperator = value;
                // Notifying ComparisonOperators lets a view re-read the list; the first read of
                // that getter builds it and hooks the current-item handler.
                OnPropertyChanged(nameof(ComparisonOperators));
                OnPropertyChanged(nameof(ComparisonOperator));
                // Runs after the field is stored, so CheckSearchControl2 and AddSearchTerm see the
                // new operator.
                OnComparisonOperatorChanged();
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private UIElement _mSearchControl;
        public UIElement SearchControl
        {
            get => _mSearchControl;
            set
            {
                if (Equals(_mSearchControl, value)) return;
                _mSearchControl = value;
                OnPropertyChanged(nameof(SearchControl));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private UIElement _mSearchControl2;
        public UIElement SearchControl2
        {
            get => _mSearchControl2;
            set
            {
                if (Equals(_mSearchControl2, value)) return;
                _mSearchControl2 = value;
                OnPropertyChanged(nameof(SearchControl2));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _mSearchControl2Visible;
        /// <summary>
        /// Turned on and off by CheckSearchControl2: true only while Range is selected.
        /// </summary>
        public bool SearchControl2Visible
        {
            get => _mSearchControl2Visible;
            set
            {
                if (_mSearchControl2Visible == value) return;
                _mSearchControl2Visible = value;
                OnPropertyChanged(nameof(SearchControl2Visible));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _mSearchOnClear;
        public bool SearchOnClear
        {
            get => _mSearchOnClear;
            set
            {
                if (_mSearchOnClear == value) return;
                _mSearchOnClear = value;
                OnPropertyChanged(nameof(SearchOnClear));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _mSearchOnChange;
        /// <summary>
        /// When true, every SearchTerm change triggers DoSearch(true). The constructor sets it
        /// false, and only building a CheckBox control turns it on.
        /// </summary>
        public bool SearchOnChange
        {
            get => _mSearchOnChange;
            set
            {
                if (_mSearchOnChange == value) return;
                _mSearchOnChange = value;
                OnPropertyChanged(nameof(SearchOnChange));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _mAutoCompleteMinSearchTermLength;
        /// <summary>
        /// GetItems returns null for patterns shorter than this, so no type-ahead query is made for
        /// them.
        /// </summary>
        public int AutoCompleteMinSearchTermLength
        {
            get => _mAutoCompleteMinSearchTermLength;
            set
            {
                if (_mAutoCompleteMinSearchTermLength == value) return;
                _mAutoCompleteMinSearchTermLength = value;
                OnPropertyChanged(nameof(AutoCompleteMinSearchTermLength));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _mAutoComplete;
        public bool AutoComplete
        {
            get => _mAutoComplete;
            set
            {
                if (_mAutoComplete == value) return;
                _mAutoComplete = value;
                OnPropertyChanged(nameof(AutoComplete));
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int _mAutoCompleteDelay;
        public int AutoCompleteDelay
        {
            get => _mAutoCompleteDelay;
            set
            {
                if (_mAutoCompleteDelay == value) return;
                _mAutoCompleteDelay = value;
                OnPropertyChanged(nameof(AutoCompleteDelay));
            }
        }

        /// <summary>
        /// Fallback list for the PriorityBinding in GetSearchControl, shown while the async
        /// SearchTermList read is still pending; each read makes a new one-item list.
        /// </summary>
        public List<string> LoadingItem
        {
            get
            {
                var l = new List<string>();
                l.Add("Liste wird geladen...");
                return l;
            }
        }

        private ObservableCollection<ComparisonTypeViewModel> _comparisonOperators;

        /// <summary>
        /// Built on first read: strings get three operators, every other type gets seven (see
        /// GetComparisonTypeList).
        /// </summary>
        public ObservableCollection<ComparisonTypeViewModel> ComparisonOperators
        {
            get
            {
                if (!_comparisonOperators.IsNull()) return _comparisonOperators;
                _comparisonOperators = new ObservableCollection<ComparisonTypeViewModel>(GetComparisonTypeList());
                // The default collection view tracks the current item, which is how a selector
                // bound to this list reports its choice.
                _comparisonOperatorsView = (CollectionView)CollectionViewSource.GetDefaultView(_comparisonOperators);
                // Which item becomes current depends on how ComparisonTypeViewModel compares,
                // because ComparisonOperator is a separate instance made in the constructor.
                _comparisonOperatorsView.MoveCurrentTo(ComparisonOperator);
                // Subscribed after MoveCurrentTo, so the initial positioning does not feed back
                // into the ComparisonOperator setter.
                _comparisonOperatorsView.CurrentChanged += ComparisonOperatorChanged;
                return _comparisonOperators;
            }
        }

        #endregion

        #region fields

        /// <summary>
        /// Set inside the ComparisonOperators getter; stays null until that property is first read.
        /// </summary>
        private CollectionView _comparisonOperatorsView;

        #endregion

        #region constructors

        /// <summary>
        /// Order matters here. The terms are set while Column and ComparisonOperator are still
        /// null, so AddSearchTerm returns early and nothing is registered. ComparisonOperator is
        /// set after SearchEngine and Column, so a Range operator can build SearchControl2 right
        /// away.
        /// </summary>
        public SearchColumnControlViewModel(SearchEngine searchEngine, SearchColumn col)
        {
            LastQuery = string.Empty;
            LastDropDownQuery = string.Empty;

            // FormatSearchTerm returns for an empty value before reading the column, so these
            // assignments work while Column is null.
            SearchTerm = string.Empty;
            SearchTerm2 = string.Empty;

            AutoCompleteMinSearchTermLength = col.AutoCompleteMinSearchTermLength;
            SearchOnClear = col.SearchOnClear;
            AutoCompleteDelay = col.AutoCompleteDelay;
            AutoComplete = col.AutoComplete;

            // Reset here; GetSearchControl may set it to true when it builds a CheckBox.
            SearchOnChange = false;

            SearchEngine = searchEngine;
            Column = col;
            Label = col.Label;
            // Setting the operator runs OnComparisonOperatorChanged. For Range this creates
            // SearchControl2 before SearchControl exists; both terms are empty, so no search runs.
            ComparisonOperator = new ComparisonTypeViewModel(col.SearchOperator);
            // The main control binds its text to SearchTerm; the control type comes from the
            // column definition.
            SearchControl = GetSearchControl(Column.SearchControl, nameof(SearchTerm));

            // This writes to the shared SearchColumn instance. DateTime columns without a format
            // get the short-date pattern "{0:d}".
            if (col.Format.IsEmpty() && col.DataType == typeof(DateTime))
            {
                col.Format = "{0:d}";
            }
        }

        #endregion

        #region private methods

        /// <summary>
        /// Drop-down handler for the ComboBox control. It reloads the value list only when the
        /// engine's column query differs from the last one captured.
        /// </summary>
        private void OnDropDownOpened(object sender, EventArgs e)
        {
            try
            {
                var q = SearchEngine.GetColumnQuery(Column);
                // Same query as last time: the cached list is kept and no engine call is made.
                if (LastDropDownQuery.IsEqual(q, true)) return;

                LastDropDownQuery = q;
                // Clearing the list raises SearchTermList; the async binding then re-reads it and
                // GetSearchTerms runs with the new query.
                SearchTermList = null;
            }
            catch (Exception e1)
            {
                Globals.InfoDev.Message.Show(e1);
            }
        }

        /// <summary>
        /// Registers the new clause. It searches at once only when SearchOnChange is set, as for
        /// CheckBox columns.
        /// </summary>
        private void OnSearchTermChanged()
        {
            Console.WriteLine(SearchTerm);
            AddSearchTerm();
            if (SearchOnChange) DoSearch(true);
        }

        /// <summary>
        /// Updates the registered clause for the range's upper bound but never searches on its own.
        /// </summary>
        private void OnSearchTerm2Changed()
        {
            Console.WriteLine(SearchTerm2);
            AddSearchTerm();
        }

        /// <summary>
        /// Shows or hides the second input first, then re-registers the clause and searches only
        /// when at least one term is filled in.
        /// </summary>
        private void OnComparisonOperatorChanged()
        {
            if (ComparisonOperator.IsNotNull()) CheckSearchControl2(ComparisonOperator.Comparison);

            try
            {
                // With both terms empty there is nothing to re-filter, so changing the operator
                // causes no search.
                if (SearchTerm.IsEmpty() && SearchTerm2.IsEmpty()) return;
                AddSearchTerm();
                DoSearch(true);
            }
            catch (Exception e)
            {
                throw new ArgumentException(e.Message);
            }
        }

        /// <summary>
        /// Explicit search from the input control; it passes false, unlike the change-driven paths.
        /// </summary>
        private void OnSearch()
        {
            DoSearch(false);
        }

        /// <summary>
        /// Clearing goes through the term setters, so the engine gets the emptied clause before any
        /// search; SearchOnClear decides whether a search follows.
        /// </summary>
        private void OnClear()
        {
            ClearSearchTerm();
            if (SearchOnClear) DoSearch(true);
        }

        /// <summary>
        /// CurrentChanged handler of the operators view; the setter's Equals check stops a repeated
        /// assignment from re-running the change logic.
        /// </summary>
        private void ComparisonOperatorChanged(object sender, EventArgs e)
        {
            ComparisonOperator = (ComparisonTypeViewModel)_comparisonOperatorsView.CurrentItem;
        }

        /// <summary>
        /// Until a drop-down query has been captured, the drop-down shows an empty list without
        /// asking the engine.
        /// </summary>
        private IEnumerable<object> GetSearchTerms()
        {
            if(!LastDropDownQuery.IsEmpty())
               return SearchEngine.GetColumnValueList(LastDropDownQuery, Column);
            return new List<object>();
        }

        /// <summary>
        /// Only non-empty terms are reset, so setters (and their AddSearchTerm and search side
        /// effects) run just for terms that actually change.
        /// </summary>
        public void ClearSearchTerm()
        {
            var t1 = SearchTerm.IsNotEmpty();
            var t2 = SearchTerm2.IsNotEmpty();

            // Both already empty: no setter runs, so no clause is added and no search is
            // triggered.
            if (!t1 && !t2) return;
            if (t1) SearchTerm = "";
            if (t2) SearchTerm2 = "";
        }

        /// <summary>
        /// Turns the current operator and terms into one WhereClause and hands it to the engine.
        /// Parse errors from FormatSearchTerm are swallowed here, so an invalid term leaves the
        /// engine without a new clause.
        /// </summary>
        private void AddSearchTerm()
        {
            // True during construction before ComparisonOperator is set, and whenever no operator
            // is selected.
            if (ComparisonOperator.IsNull()) return;


            try
            {
                switch (ComparisonOperator.Comparison)
                {
                    // Range becomes lower and upper bounds. For "10" and "20" this gives (col >=
                    // 10) AND (col <= 20). With only "20" it gives col <= 20. With only "10" it
                    // gives col >= 10. With both empty, a >= clause whose value is null is still
                    // added.
                    case ComparisonType.Range:
                        var clause1 = BuildWhereClause(Column, ComparisonType.GreaterOrEquals, SearchTerm);
                        // Without an upper bound the lower-bound clause is used alone.
                        if (SearchTerm2.IsNotEmpty())
                        {
                            var clause2 = BuildWhereClause(Column, ComparisonType.LessOrEquals, SearchTerm2);

                            // Both bounds present: the upper clause is attached to the lower one
                            // with And.
                            if (SearchTerm.IsNotEmpty())
                            {
                                clause1.AddClause(QueryBuilder.Enums.LogicOperator.And, clause2);
                            }
                            else
                            {
                                // Empty lower bound: only the upper clause is kept.
                                clause1 = clause2;
                            }
                        }

                        SearchEngine.AddSearchTerm(clause1);
                        break;
                    // Any other operator gives a single clause comparing the column with
                    // SearchTerm.
                    default:
                        SearchEngine.AddSearchTerm(BuildWhereClause(Column, ComparisonOperator.Comparison, SearchTerm));
                        break;
                }
            }
            catch
            {
                // ignored
            }


        }

        /// <summary>
        /// Raises Search; the log line runs only if the handlers did not throw, and any failure is
        /// shown instead of propagating.
        /// </summary>
        private void DoSearch(bool ifAnySearchTerm)
        {
            try
            {
                Search?.Invoke(ifAnySearchTerm);
                Console.WriteLine($@"Searched: {Column.Name} {SearchTerm}");
            }
            catch (Exception e)
            {
                Globals.InfoDev.Message.Show(e);
            }
        }

        /// <summary>
        /// The value passed to WhereClause is the typed result of FormatSearchTerm, not the raw
        /// text.
        /// </summary>
        private WhereClause BuildWhereClause(SearchColumn col, ComparisonType comp, string value)
        {
            return new WhereClause(col, comp, FormatSearchTerm(col, comp, value));
        }

        /// <summary>
        /// Converts text to a value of the column's DataType, chosen by its TypeCode. It throws
        /// ArgumentException when the text does not fit the type. AddSearchTerm swallows that; the
        /// term setters let it reach the binding as a validation error.
        /// </summary>
        private object FormatSearchTerm(SearchColumn col, ComparisonType comp, string value)
        {
            object result = null;
            // Returns before the column is read, so empty input never fails and maps to a null
            // value.
            if (!value.IsNotEmpty()) return null;

            // Types not listed below (for example Int64) fall to default and give null.
            switch (Type.GetTypeCode(col.DataType))
            {
                // bool.TryParse accepts "true"/"false" in any case; anything else, such as "1",
                // throws.
                case TypeCode.Boolean:
                    if (bool.TryParse(value, out var r))
                        result = r;
                    else
                        throw new ArgumentException("kein bool");
                    break;
                // Parses with DateTime.Parse after IsDate accepts the text, using the current
                // culture.
                case TypeCode.DateTime:
                    if (value.IsDate())
                    {
                        var d = DateTime.Parse(value);
                        result = d;
                    }
                    else throw new ArgumentException("kein Date");
                    break;
                // NumberStyles.Float allows sign, decimal point and exponent but no thousands
                // separators.
                case TypeCode.Decimal:
                    if (value.IsNumeric())
                    {
                        decimal d = decimal.Parse(value, NumberStyles.Float);
                        result = d;
                    }
                    else throw new ArgumentException("kein decimal");
                    break;
                // NumberStyles.Any also allows thousands separators and a currency symbol.
                case TypeCode.Double:
                    if (value.IsNumeric())
                    {
                        double d = double.Parse(value, NumberStyles.Any);
                        result = d;
                    }
                    else throw new ArgumentException("kein double");
                    break;
                // For Int32 the original string is passed on unchanged once IsNumeric accepts it.
                case TypeCode.Int32:
                    if (value.IsNumeric())
                        result = value;
                    else throw new ArgumentException("kein int");
                    break;
                case TypeCode.String:
                    result = value;
                    // Like ("enthält") wraps the value in WildCardAny on both sides: with wildcard W,
                    // "abc" becomes "WabcW".
                    if (comp == ComparisonType.Like)
                        result = "{0}{1}{0}".FormatStr(SearchEngine.WildCardAny, value);
                    break;
                default:
                    break;
            }

            return result;
        }

        /// <summary>
        /// Range is only offered for non-string columns, because the string list has no Range
        /// entry.
        /// </summary>
        private List<ComparisonTypeViewModel> GetComparisonTypeList()
        {

            switch (Type.GetTypeCode(Column.DataType))
            {

                // String columns get Equals, Like and NotEquals.
                case TypeCode.String:
                    return new List<ComparisonTypeViewModel>
                    { new ComparisonTypeViewModel(ComparisonType.Equals),
                        new ComparisonTypeViewModel(ComparisonType.Like),
                        new ComparisonTypeViewModel(ComparisonType.NotEquals)};
                default:
                    break;
            }

            // All non-string types, Boolean included, get the seven comparison and range
            // operators.
            return new List<ComparisonTypeViewModel>
            { new ComparisonTypeViewModel(ComparisonType.Equals),
                new ComparisonTypeViewModel(ComparisonType.GreaterThen),
                new ComparisonTypeViewModel(ComparisonType.GreaterOrEquals),
                new ComparisonTypeViewModel(ComparisonType.LessThen),
                new ComparisonTypeViewModel(ComparisonType.LessOrEquals),
                new ComparisonTypeViewModel(ComparisonType.NotEquals),
                new ComparisonTypeViewModel(ComparisonType.Range)};
        }

        #endregion

        #region IAutoCompleteDataProvider implementation

        /// <summary>
        /// Type-ahead source for the auto-complete manager. It always builds a Like clause with
        /// wildcards on both sides, unlike FormatSearchTerm, which wraps only for string columns.
        /// </summary>
        public IEnumerable<string> GetItems(string textPattern, int maxResults)
        {

            if (textPattern.IsNotEmpty())
            {
                switch (Type.GetTypeCode(Column.DataType))
                {
                    case TypeCode.Double:
                    case TypeCode.Decimal:
                        if (textPattern.IsNumeric())
                        {
                            Console.WriteLine(textPattern);
                            // Decimal separator normalisation for numeric columns: "3,5" becomes
                            // "3.5" before the query.
                            textPattern = textPattern.Replace(',', '.');
                            Console.WriteLine(textPattern);
                        }
                        break;

                    default:
                        break;
                }


            }

            // With a minimum length of 3, "ab" returns null (no suggestions) and "abc" queries the
            // engine.
            if (textPattern.Length < AutoCompleteMinSearchTermLength) return null;

            // Passes this instance along with the clause so the engine can hand it the type-ahead
            // results.
            return SearchEngine.GetTypeAheadResult(
                    new WhereClause(Column, ComparisonType.Like,
                    $"{SearchEngine.WildCardAny}{textPattern}{SearchEngine.WildCardAny}"),
                    this);
        }

        #endregion

        #region helper

        /// <summary>
        /// Builds the input control for the given type. searchBinding is a property name
        /// ("SearchTerm" or "SearchTerm2"); the bindings use it as a path against the control's
        /// DataContext. Unknown types return null.
        /// </summary>
        private UIElement GetSearchControl(SearchContolType type, string searchBinding)
        {
            switch (type)
            {

                    // Full input: drop-down list, search and clear events, and asynchronous
                    // auto-complete fed by GetItems.
                    case SearchContolType.ComboBox:
                    {
                        var ctl = new SearchInputControl();
                        ctl.DropDownOpened += OnDropDownOpened;
                        ctl.Search += OnSearch;
                        ctl.Clear += OnClear;
                    
                        ctl.AutoCompleteManager.DataProvider = this;
                        ctl.AutoCompleteManager.AutoAppend = false;
                        ctl.AutoCompleteManager.AutoSelectFirstSuggestion = false;
                        ctl.AutoCompleteManager.Asynchronous = true;
                        ctl.AutoCompleteManager.Delay = AutoCompleteDelay;
                        ctl.AutoCompleteManager.AutoComplete = AutoComplete;

                        // PriorityBinding shows LoadingItem until the async SearchTermList read
                        // finishes, then switches to the loaded values.
                        var pb = new PriorityBinding();
                        pb.Bindings.Add(new Binding($"{nameof(SearchTermList)}")
                            {
                                IsAsync = true
                            }
                        );
                        pb.Bindings.Add(new Binding($"{nameof(LoadingItem)}"));

                        ctl.SetBinding(ItemsControl.ItemsSourceProperty, pb);
                        // ValidatesOnExceptions turns the ArgumentException from the SearchTerm
                        // setter into a validation error on the control; NotifyOnValidationError
                        // also raises the Validation.Error event.
                        ctl.SetBinding(ComboBox.TextProperty, new Binding(searchBinding)
                            {
                                ValidatesOnExceptions = true,
                                NotifyOnValidationError = true
                            }
                        );
                        ctl.Padding = new Thickness(2, 0, 2, 0);
                        ctl.Margin = new Thickness(0, 0, 2, 0);
                        ctl.HorizontalAlignment = HorizontalAlignment.Stretch;
                        return ctl;
                        
                    }
                    // Same input control without the drop-down handler or an items binding, and
                    // Asynchronous left at its default.
                    case SearchContolType.TextBox:
                    {
                        var ctl = new SearchInputControl
                        {
                            AutoCompleteManager =
                            {
                                DataProvider = this,
                                AutoAppend = false,
                                AutoSelectFirstSuggestion = false,
                                Delay = AutoCompleteDelay,
                                AutoComplete = AutoComplete
                            }
                        };

                        ctl.Search += OnSearch;
                        ctl.Clear += OnClear;
                        ctl.SetBinding(ComboBox.TextProperty, new Binding(searchBinding)
                            {
                                ValidatesOnExceptions = true
                            }
                        );
                        ctl.Padding = new Thickness(2, 0, 2, 0);
                        ctl.Margin = new Thickness(0, 0, 2, 0);
                        ctl.HorizontalAlignment = HorizontalAlignment.Stretch;
                        return ctl;
                    }
                    // Three-state, so "not set" is possible; the converter maps the bound string
                    // to a nullable bool and back.
                    case SearchContolType.CheckBox:
                    {
                        var ctl = new CheckBox
                        {
                            IsThreeState = true,
                            Padding = new Thickness(2, 0, 2, 0)
                        };

                        ctl.SetBinding(ToggleButton.IsCheckedProperty, new Binding(searchBinding)
                            {
                                Converter = new StringToNullableBooleanConverter()
                            }
                        );
                        // A check box has no search button here, so each toggle starts a search
                        // through OnSearchTermChanged.
                        SearchOnChange = true;
                        return ctl;
                    }
                    // Date-only input; the converter maps the bound string term to a nullable
                    // date.
                    case SearchContolType.DatePicker:
                    {
                        var ctl = new BorderlessDatePicker
                        {
                            FirstDayOfWeek = DayOfWeek.Monday,
                            Padding = new Thickness(2, 0, 2, 0),
                            Background = null,
                            BorderBrush = null,
                            BorderThickness = new Thickness(0)
                        };

                        ctl.SetBinding(DatePicker.SelectedDateProperty, new Binding(searchBinding)
                            {
                                ValidatesOnExceptions = true,
                                Converter = new StringToNullableDateConverter()
                            }
                        );
                        return ctl;
                    }
                    // Text input overlaid with a narrow date-picker button; both bind to the same
                    // term, so typing and picking update one value.
                    case SearchContolType.DatePickerWithTextBox:
                    {
                        // Built by recursion. The 30-unit width and right margin of 30 keep the
                        // picker button inside the right side of the text input.
                        var datePicker = GetSearchControl(SearchContolType.DatePicker, searchBinding) as DatePicker;
                        datePicker.Width = 30;
                        datePicker.HorizontalAlignment = HorizontalAlignment.Right;
                        datePicker.VerticalAlignment = VerticalAlignment.Center;
                        datePicker.Margin = new Thickness(0, 0, 30, 0);
                        datePicker.BorderBrush = null;


                        // Added first, so the date picker, added after it, is drawn on top within
                        // the Grid.
                        var tb0 = GetSearchControl(SearchContolType.ComboBox, searchBinding);
                        var grid = new Grid();
                        grid.Children.Add(tb0);
                        grid.Children.Add(datePicker);

                        return grid;
                    }
                    default:
                        return null;
                }
        }

        /// <summary>
        /// Keeps the second input in line with the operator: shown for Range, hidden otherwise.
        /// </summary>
        private void CheckSearchControl2(ComparisonType compType)
        {
            if (compType == ComparisonType.Range)
            {
                // Created once on first use of Range and then reused, bound to SearchTerm2.
                if (SearchControl2 == null)
                    SearchControl2 = GetSearchControl(Column.SearchControl, nameof(SearchTerm2));
                SearchControl2Visible = true;
            }
            else
            {
                // Leaving Range clears the upper bound, and the SearchTerm2 setter then
                // re-registers the clause without it.
                SearchControl2Visible = false;
                if (SearchTerm2.IsNotEmpty())
                    SearchTerm2 = "";
            }
        }

        #endregion

        /// <summary>
        /// Drops the references to both controls and the engine; the property setters raise change
        /// notifications for them.
        /// </summary>
        public void Dispose()
        {
            SearchControl = null;
            SearchControl2 = null;
            SearchEngine = null;
        }
    }
}
