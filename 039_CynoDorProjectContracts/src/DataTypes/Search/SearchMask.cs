/*
 * Models a configurable search: SearchData holds a name, a Layout, Advanced settings and
 * observable lists of search tables and result tables, and round-trips itself through XML.
 * Property changes are funnelled upward: collection changes and changes inside the current Layout
 * or Advanced object are re-raised as a change of the matching SearchData property, so a listener
 * needs only one subscription. TableBase gives tables identity and ordering by Id alone.
 * SearchColumn derives its default operator and input control from the column's data type.
 * JoinClause is a fixed record linking a column of one table to a column of another.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.CompilerServices;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Xml;
using System.Xml.Serialization;
using CynoDor.Project.Contracts;
using CynoDor.Project.Contracts.Enums;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    /// <summary>
    /// Immutable join description: every field is readonly and set once in the constructor,
    /// relating SourceTable.SourceColumn to TargetTable.TargetColumn through ComparisonOperator
    /// under the given JoinType.
    /// </summary>
    public class JoinClause
    {
        public readonly LinkType                JoinType;
        public readonly TableBase               SourceTable;
        public readonly string                  SourceColumn;
        public readonly ComparisonType ComparisonOperator;
        public readonly TableBase TargetTable;
        public readonly string TargetColumn;

        public JoinClause(LinkType join, TableBase sourceTable, string sourceColName, ComparisonType @operator,
                          TableBase targetTable, string targetColName)
        {
            JoinType           = join;
            SourceTable           = sourceTable;
            SourceColumn          = sourceColName;
            ComparisonOperator = @operator;
            TargetTable           = targetTable;
            TargetColumn          = targetColName;
        }
    }

    /// <summary>
    /// XmlRoot fixes the root element name that Serialize writes and Deserialize expects.
    /// </summary>
    [XmlRoot("SearchData")]
    [DisplayName("Suchkonfiguration")]
    public class SearchData
        : NotifyChanged
    {
        /// <summary>
        /// Creates both collections and hooks their CollectionChanged, so adding, removing or
        /// replacing an item raises PropertyChanged for Tables or ResultTables.
        /// </summary>
        public SearchData()
        {
            Tables = new ObservableCollection<SearchTable>();
            Tables.CollectionChanged += (x, y) => { RaisePropertyChanged("Tables"); };
            ResultTables = new ObservableCollection<ResultTable>();
            ResultTables.CollectionChanged += (x, y) => { RaisePropertyChanged("ResultTables"); };
        }

        private string _name;

        [Display(Name = "Name",
            Order = 0)]
        public string Name
        {
            get { return _name; }
            set
            {
                // Ordinal comparison: a value differing only in case still counts as a change and
                // notifies, while an equal value returns without raising PropertyChanged.
                if (string.Equals(_name, value, StringComparison.Ordinal))
                    return;
                _name = value;
                RaisePropertyChanged();
            }
        }

        private Layout _searchLayout;

        [Display(Name = "Darstellung",
            Order = 1,
            Prompt = "Expandable")]
        public Layout Layout
        {
            // Never returns null on read: the first read with no assigned Layout creates a default
            // one and keeps it.
            get { return _searchLayout ?? (_searchLayout = new Layout()); }
            set
            {
                if (Equals(_searchLayout, value))
                    return;
                // Detach from the outgoing Layout first, so later edits to an object no longer
                // held here do not raise Layout on this instance; the new one is attached after
                // the notification.
                if (_searchLayout != null)
                {
                    _searchLayout.PropertyChanged -= LayOutChanged;
                }
                _searchLayout = value;
                RaisePropertyChanged();
                if (_searchLayout != null)
                {
                    _searchLayout.PropertyChanged += LayOutChanged;
                }
            }
        }

        private Advanced _advanced;

        [Display(Name = "Erweitert",
            Order = 2, Prompt = "Expandable")]
        public Advanced Advanced 
        { 
            // Same lazy default as Layout: a read with no assigned Advanced creates and stores a
            // new one.
            get { return _advanced ?? (_advanced = new Advanced());}
            set
            {
                if (Equals(_advanced, value))
                    return;
                // Swapping mirrors Layout: the old Advanced is detached and the new one attached,
                // so only the current object's changes are forwarded.
                if (_advanced != null)
                {
                    _advanced.PropertyChanged -= AdvancedChanged;
                }
                _advanced = value;
                RaisePropertyChanged();
                if (_advanced != null)
                {
                    _advanced.PropertyChanged += AdvancedChanged;
                }
            }
        }

        private ObservableCollection<SearchTable> _tables;

        [Display(Name = "Suchtabellen",
            Order = 3)]
        public ObservableCollection<SearchTable> Tables
        {
            get { return _tables; }
            set
            {
                // Equals on two collections compares references, so assigning the same instance
                // does nothing, while a different instance, even with equal items, replaces it and
                // notifies.
                if (Equals(Tables, value))
                    return;
                _tables = value;
                RaisePropertyChanged();
            }
        }

        private ObservableCollection<ResultTable> _resultTables;

        [Display(Name = "Ergebnistabellen",
            Order = 4)]
        public ObservableCollection<ResultTable> ResultTables
        {
            get { return _resultTables; }
            set
            {
                if (Equals(ResultTables, value))
                    return;
                _resultTables = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// Any property change inside the current Layout is reported as a change of Layout itself,
        /// without the inner property name.
        /// </summary>
        private void LayOutChanged(object sender, PropertyChangedEventArgs e)
        {
            RaisePropertyChanged("Layout");
        }
        /// <summary>
        /// Same forwarding for the current Advanced object.
        /// </summary>
        private void AdvancedChanged(object sender, PropertyChangedEventArgs e)
        {
            RaisePropertyChanged("Advanced");
        }

        /// <summary>
        /// Returns null for null or empty text, for text that does not begin with '&lt;' (leading
        /// whitespace counts, so " &lt;SearchData/&gt;" gives null), and when deserialization
        /// throws; the exception is logged and not rethrown.
        /// </summary>
        public static SearchData Deserialize(string xmlstring)
        {
            SearchData obj = null;
            if (!string.IsNullOrEmpty(xmlstring) && xmlstring.StartsWith("<"))
            {
                using (var textReader = new System.IO.StringReader(xmlstring))
                {
                    using (var reader = new XmlTextReader(textReader))
                    {
                        // With no resolver, external DTDs and entities referenced by the XML are
                        // not fetched during reading.
                        reader.XmlResolver = null;
                        try
                        {
                            // The serializer is created for SearchData, so a successful read
                            // yields that type and the cast cannot fail.
                            var serializer = new XmlSerializer(typeof(SearchData));
                            obj = (SearchData)serializer.Deserialize(reader);

                        }
                        catch (Exception ex)
                        {
                            Globals.Info.Protocol.Write(ex);
                        }
                    }
                }
            }
            return obj;
        }
        /// <summary>
        /// Returns the whole object graph as XML text, or null after logging when serialization
        /// throws; the using block disposes the writer either way.
        /// </summary>
        public string Serialize()
        {
            using (var textWriter = new System.IO.StringWriter())
            {
                try
                {
                    var serializer = new XmlSerializer(typeof(SearchData));
                    serializer.Serialize(textWriter, this);
                    return textWriter.ToString();
                }
                catch (Exception ex)
                {
                    Globals.Info.Protocol.Write(ex);
                }
            }

            return null;
        }
    }

    [DisplayName("Suchtabelle")]
    public class SearchTable
        : TableBase
    {
        /// <summary>
        /// Starts as an empty collection so a new table can take columns without a null check; the
        /// setter replaces it only for a different instance.
        /// </summary>
        private ObservableCollection<SearchColumn> _searchColumns = new ObservableCollection<SearchColumn>();

        [DisplayName("Suchspalten")]
        public ObservableCollection<SearchColumn> SearchColumns
        {
            get { return _searchColumns; }
            set
            {
                if (Equals(SearchColumns, value))
                    return;
                _searchColumns = value;
                RaisePropertyChanged();
            }
        }
    }
    [DisplayName("Ergebnistabelle")]
    public class ResultTable
        : TableBase
    {
        /// <summary>
        /// Created empty like SearchColumns; assigning the current instance again raises nothing.
        /// </summary>
        private ObservableCollection<ResultColumn> _columns = new ObservableCollection<ResultColumn>();

        [DisplayName("Ergebnisspalten")]
        public ObservableCollection<ResultColumn> ResultColumns
        {
            get { return _columns; }
            set
            {
                if (Equals(ResultColumns, value))
                    return;
                _columns = value;
                RaisePropertyChanged();
            }
        }
    }

    /// <summary>
    /// Base for search and result tables; identity is the Id Guid alone, so equality and ordering
    /// ignore Name, Schema and Filter.
    /// </summary>
    public class TableBase
        : ItemBase, IComparable, IComparable<TableBase>, IEquatable<TableBase>
    {
        private Guid _id;

        /// <summary>
        /// Browsable(false) keeps Id out of property grids; Schema and Filter below are hidden the
        /// same way.
        /// </summary>
        [Browsable(false)]
        public Guid Id
        {
            get { return _id; }
            set
            {
                if (_id == value)
                    return;
                _id = value;
                RaisePropertyChanged();
            }
        }

        private string _schema;

        [Browsable(false)]
        public string Schema
        {
            get { return _schema; }
            set
            {
                if (string.Equals(_schema, value, StringComparison.Ordinal))
                    return;
                _schema = value;
                RaisePropertyChanged();
            }
        }

        private string _filter;

        [Browsable(false)]
        public string Filter
        {
            get { return _filter; }
            set
            {
                if (string.Equals(_filter, value, StringComparison.Ordinal))
                    return;
                _filter = value;
                RaisePropertyChanged();
            }
        }

        private bool _labelVisible;

        [Display(Name = "Beschriftung anzeigen",
            Order = 3)]
        public bool LabelVisible
        {
            get { return _labelVisible; }
            set
            {
                if (_labelVisible == value)
                    return;
                _labelVisible = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// Qualifies the name with its schema when one is set: Schema "dbo" and Name "Orders" give
        /// "dbo.Orders"; otherwise only Name is returned.
        /// </summary>
        public override string ToString()
        {
            if (!Schema.IsEmpty())
                return Schema + "." + Name;
            return Name;
        }

        /// <summary>
        /// Orders by the ordinal text of the Ids, not by Guid comparison; a non-TableBase or null
        /// argument becomes a null string, which CompareOrdinal ranks lowest, so the result is
        /// positive.
        /// </summary>
        public int CompareTo(object obj)
        {
            return string.CompareOrdinal(Id.ToString(), (obj as TableBase)?.Id.ToString());
        }

        /// <summary>
        /// Same text ordering as the object overload, but other is dereferenced directly, so a null
        /// argument throws NullReferenceException.
        /// </summary>
        public int CompareTo(TableBase other)
        {
            return string.CompareOrdinal(Id.ToString(), other.Id.ToString());
        }

        /// <summary>
        /// A null other gives a null Guid?, which boxes to null and makes Guid.Equals return false;
        /// otherwise the two Ids are compared.
        /// </summary>
        public bool Equals(TableBase other)
        {
            return Id.Equals(other?.Id);
        }
    }

    [DisplayName("Suchspalte")]
    public class SearchColumn
        : ColumnBase
    {
        /// <summary>
        /// Not serialized itself: the type is persisted as DataTypeString, its FullName, and
        /// resolved on every read with Type.GetType, which yields null for a name it cannot
        /// resolve.
        /// </summary>
        [XmlIgnore]
        [Browsable(false)]
        public Type DataType
        {
            get { return Type.GetType(DataTypeString); }
            set
            {
                // Compared through the getter, so assigning the type already stored changes
                // nothing and keeps the current operator and control.
                if (DataType == value)
                    return;
                DataTypeString = value.FullName;
                // Setting a type resets the operator: string gets Like, everything else Equals;
                // bool and DateTime also force their control, e.g. typeof(int) sets Equals and
                // leaves SearchControl unchanged.
                if (value == typeof(string))
                {
                    SearchOperator = ComparisonType.Like;
                }
                else if (value == typeof(bool))
                {
                    // Goes through the SearchControl setter, which for CheckBox also sets Equals
                    // and hides the operator.
                    SearchControl = SearchContolType.CheckBox;
                    SearchOperator = ComparisonType.Equals;
                }
                else if (value == typeof(DateTime))
                {
                    SearchControl = SearchContolType.DatePickerCombo;
                    SearchOperator = ComparisonType.Equals;
                }
                else
                {
                    SearchOperator = ComparisonType.Equals;
                }
                // Raised last, after the type name, operator and control hold their new values.
                RaisePropertyChanged();
            }
        }

        private ComparisonType _searchOperator;

        [DisplayName("Suchoperator")]
        public ComparisonType SearchOperator
        {
            get { return _searchOperator; }
            set
            {
                if (_searchOperator == value)
                    return;
                _searchOperator = value;
                RaisePropertyChanged();
            }
        }

        private bool _searchOperatorVisible;

        [DisplayName("Suchoperator anzeigen")]
        public bool SearchOperatorVisible
        {
            get { return _searchOperatorVisible; }
            set
            {
                if (_searchOperatorVisible == value)
                    return;
                _searchOperatorVisible = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// Three-state: null is a value of its own beside true and false; Equals on the boxed
        /// values treats null to null as unchanged.
        /// </summary>
        private bool? _searchOperatorHasBorder;

        [DisplayName("Suchoperator mit Rahmen")]
        public bool? SearchOperatorHasBorder
        {
            get { return _searchOperatorHasBorder; }
            set
            {
                if (Equals(SearchOperatorHasBorder, value))
                    return;
                _searchOperatorHasBorder = value;
                RaisePropertyChanged();
            }
        }

        private SearchContolType _searchcontrol;
        public SearchContolType SearchControl
        {
            get { return _searchcontrol; }
            set
            {
                if (_searchcontrol == value)
                    return;
                _searchcontrol = value;
                RaisePropertyChanged();
                // Choosing CheckBox forces Equals and hides the operator; switching to another
                // control later does not make it visible again.
                if (SearchControl == SearchContolType.CheckBox)
                {
                    SearchOperator = ComparisonType.Equals;
                    SearchOperatorVisible = false;
                }
            }
        }

        private bool _labelVisible;

        [Display(Name = "Beschriftung anzeigen", Order = 3)]
        public bool LabelVisible
        {
            get { return _labelVisible; }
            set
            {
                if (_labelVisible == value)
                    return;
                _labelVisible = value;
                RaisePropertyChanged();
            }
        }
        private bool _searchOnClear;
        [Description("Automatisch neu Suchen nach löschen eines Suchparameters")]
        public bool SearchOnClear
        {
            get { return _searchOnClear; }
            set
            {
                if (_searchOnClear == value)
                    return;
                _searchOnClear = value;
                RaisePropertyChanged();
            }
        }
        private int _autoCompleteMinSearchTermLength;
        [DisplayName("Autoverv. min Länge")]
        [Description("Autovervollständigen: Minimale Suchparameterlänge")]
        public int AutoCompleteMinSearchTermLength
        {
            get { return _autoCompleteMinSearchTermLength; }
            set
            {
                if (_autoCompleteMinSearchTermLength == value)
                    return;
                _autoCompleteMinSearchTermLength = value;
                RaisePropertyChanged();
            }
        }
        private int _autoCompleteDelay;
        [DisplayName("Autoverv. Verzögerung")]
        [Description("Autovervollständigen: Vorschläge verzögert aktualisieren (ms)")]
        public int AutoCompleteDelay
        {
            get { return _autoCompleteDelay; }
            set
            {
                if (_autoCompleteDelay == value)
                    return;
                _autoCompleteDelay = value;
                RaisePropertyChanged();
            }
        }
        private int _autoCompleteMaxResults;
        [DisplayName("Autoverv. max Ergebnisanzahl")]
        [Description("Autovervollständigen: Maximale Anzahl Ergebnisse")]

        public int AutoCompleteMaxResults
        {
            get { return _autoCompleteMaxResults; }
            set
            {
                if (_autoCompleteMaxResults == value)
                    return;
                _autoCompleteMaxResults = value;
                RaisePropertyChanged();
            }
        }
        private bool _autoComplete;
        [DisplayName("Autovervollständigen")]
        [Description("Autovervollständigen aktivieren")]
        public bool AutoComplete
        {
            get { return _autoComplete; }
            set
            {
                if (_autoComplete == value)
                    return;
                _autoComplete = value;
                RaisePropertyChanged();
            }
        }
        /// <summary>
        /// Order matters: DataType first sets the operator to Like for string, and SearchControl is
        /// set after SearchOperatorVisible, so a CheckBox default would hide the operator again;
        /// with ComboBox the operator stays Like and visible. Autocomplete defaults to on, with a
        /// minimum of 1 character, a 300 ms delay and 50 results.
        /// </summary>
        public SearchColumn()
        {
            DataType               = typeof(string);
            LabelVisible           = true;
            SearchOperatorVisible  = true;
            SearchControl          = SearchContolType.ComboBox;
            SearchOnClear          = true;
            AutoCompleteMinSearchTermLength = 1;
            AutoCompleteDelay = 300;
            AutoCompleteMaxResults = 50;
            AutoComplete = true;
        }

        /// <summary>
        /// Each overload chains to the one before, so all defaults of the parameterless constructor
        /// apply before Name, and then Table, is set.
        /// </summary>
        public SearchColumn(string colName)
            : this()
        {
            Name = colName;
        }

        public SearchColumn(string colName, TableBase tab)
            : this(colName)
        {
            Table = tab;
        }
    }
}
