/*
 * Describes a column of a search table by adding a data type, a primary-key flag, a format string,
 * the owning table and a sort position to the name and label from ItemBase. The data type is
 * stored as a type-name string so that it can be serialized. DataType is only a view of that
 * string: it is XmlIgnore and hidden from browsing, and its getter resolves the name again with
 * Type.GetType on every read. Both constructors start with System.String as the type.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    public class ColumnBase : ItemBase
    {
        string _dataTypeString;
        bool _isPrimaryKey;
        string _format;
        TableBase _table;
        int _sort;

        [DisplayName("Datentyp")]
        public string DataTypeString
        {
            get => _dataTypeString;
            set
            {
                if (string.Equals(_dataTypeString, value, StringComparison.Ordinal))
                    return;
                _dataTypeString = value;
                // DataType is raised as well because its value comes from this string.
                RaisePropertyChanged(nameof(DataType));
                RaisePropertyChanged(nameof(DataTypeString));
            }
        }
        [XmlIgnore]
        [Browsable(false)]
        public Type DataType
        {
            // Type.GetType with a name that has no assembly part only finds types in the calling
            // assembly or the core library. It returns null for a name it cannot resolve.
            get => Type.GetType(DataTypeString);
            set
            {
                if (DataType == value)
                    return;
                // Only the full name is stored, without the assembly, so core types such as
                // System.Int32 survive the round trip through the string.
                DataTypeString = value.FullName;
                RaisePropertyChanged(nameof(DataType));
            }
        }
        [DisplayName("Primärschlüssel")]
        public bool IsPrimaryKey
        {
            get => _isPrimaryKey;
            set
            {
                if (_isPrimaryKey == value)
                    return;
                _isPrimaryKey = value;
                RaisePropertyChanged(nameof(IsPrimaryKey));
            }
        }
        [DisplayName("Formatierung")]
        public string Format
        {
            get => _format;
            set
            {
                if (string.Equals(_format, value, StringComparison.Ordinal))
                    return;
                _format = value;
                RaisePropertyChanged(nameof(Format));
            }
        }
        [Browsable(false)]
        public TableBase Table
        {
            get => _table;
            set
            {
                // Uses static object.Equals, so two tables count as the same if they are the same
                // reference or their Equals override says so.
                if (Equals(_table, value))
                    return;
                _table = value;
                RaisePropertyChanged(nameof(Table));
            }
        }
        [DisplayName("Reihenfolge")]
        public int Sort
        {
            get => _sort;
            set
            {
                if (_sort == value)
                    return;
                _sort = value;
                RaisePropertyChanged(nameof(Sort));
            }
        }

        /// <summary>
        /// Goes through the DataTypeString setter, so a new column holds "System.String" and
        /// DataType resolves to typeof(string).
        /// </summary>
        public ColumnBase()
        {
            DataTypeString = typeof(string).FullName;
        }

        /// <summary>
        /// Chains to the parameterless constructor so that the default data type is also set when a
        /// name is given.
        /// </summary>
        public ColumnBase(string colName) : this()
        {
            Name = colName;
        }
    }
}
