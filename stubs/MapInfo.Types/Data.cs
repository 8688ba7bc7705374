// Stand-in for MapInfo Pro's .NET API (MapInfo.Types.dll, namespace MapInfo.Types.Data): tables and columns.
using System.Collections.Generic;

namespace MapInfo.Types.Data
{
    /// <summary>How a table is held: an ordinary table or a live (direct) server table.</summary>
    public enum TableType { Table, Direct }

    public interface ITable
    {
        string Alias { get; }
        TableType TableType { get; }
        bool IsMappable { get; }
        bool IsReadOnly { get; }
        IEnumerable<IColumn> Columns { get; }
        string CoordSysWithoutBounds { get; }
        string MappableTableName { get; }
        string FullPath { get; }
        bool IsTemporary { get; }
        bool IsHidden { get; }
        long RowCount();
        void Close(bool interactive);
    }

    public interface ITables : IEnumerable<ITable>
    {
        int Count { get; }
        ITable this[string alias] { get; }
    }

    public interface IColumn
    {
        string Name { get; }
    }

    /// <summary>The MapBasic column types a table column can have.</summary>
    public enum ColumnType
    {
        Character,
        Integer,
        Float,
        Date,
        DateTime,
        Logical
    }
}
