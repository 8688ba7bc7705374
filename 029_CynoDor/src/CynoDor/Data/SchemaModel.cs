/*
 * Declares the contracts that describe a database schema: table and view kinds, columns, indexes,
 * relationships, triggers, stored procedures and functions, mostly as property contracts.
 * ITableInfo is the hub, holding the column, index, relationship and trigger lists and answering
 * column lookups by name. IIndexInfo reuses IColumnInfo for its columns and also serves as the
 * primary key of tables and views.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace CynoDor.Data
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public enum DbTableType
    {
        /// <summary>
        /// The Description texts are display labels that can be read through DescriptionAttribute;
        /// Unknown is value 0 and so is the default of an unset field.
        /// </summary>
        [System.ComponentModel.Description("Unbekannt")]
        Unknown,
        [System.ComponentModel.Description("Tabelle")]
        Table,
        [System.ComponentModel.Description("Sicht")]
        View
    }

    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface ITable
    {
        string Name { get; set; }
        string Schema { get; set; }
        string TableTypeName { get; set; }
        /// <summary>
        /// Only TableTypeName has a setter, so through this contract TableType and
        /// TableTypeDescription can only be read.
        /// </summary>
        DbTableType TableType { get; }
        string TableTypeDescription { get; }
    }

    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface IColumn
    {
        string Name { get; set; }
        string DisplayName { get; set; }
        string DataType { get; set; }
        System.Type Type { get; set; }
        int DataTypeLength { get; set; }
        int DataTypeDecimalplaces { get; set; }
        int DefaultOrder { get; set; }
        bool IsPrimaryKey { get; set; }
        string Format { get; set; }
        bool Searchable { get; set; }
        /// <summary>
        /// Any implementing class meets ToString and Equals(object) through System.Object even
        /// without an override, so only the IColumn and string overloads must be written.
        /// </summary>
        string ToString();

        bool Equals(IColumn col);

        bool Equals(string col);

        bool Equals(object obj);
    }

    /// <summary>
    /// Values are distinct powers of two, so one trigger can cover several events: Insert | Delete
    /// gives 5. The byte base leaves room for at most eight flags.
    /// </summary>
    [System.Flags]
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public enum TriggerType : byte
    {
        Insert = 1,
        Update = 2,
        Delete = 4
    }

    /// <summary>
    /// This is not a Flags enum, so each relationship has exactly one kind. OR-ing 2 and 3 gives 3,
    /// which is already LoeschWeitergabe, so the combined kind needs its own value 4.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public enum RelationShipType : byte
    {
        None = 0,
        ReferentielleIntegritaet = 1,
        AktualisierungsWeitergabe = 2,
        LoeschWeitergabe = 3,
        LoeschUndAktualisierungsWeitergabe = 4
    }
    /* Relationen*/
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface IRelationShipInfo
    {
        string PrimaryKeyTableName { get; set; }
        string ForeignKeyTableName { get; set; }
        RelationShipType RelationShipType { get; set; }
        string RelationShipName { get; set; }
        /// <summary>
        /// These lists are get-only, so callers fill them in place rather than replace them.
        /// </summary>
        List<string> PrimaryKeyColumns { get; }
        List<string> ForeignKeyColumns { get; }
    }


    // Information über gespeicherte Prozesse
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface IStoredProcedureInfo
    {
        string Name { get; set; }
        string Schema { get; set; }
        string Params { get; set; }
        string Sql { get; set; }
    }

    // Information über funktionen
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface IFunctionInfo
    {
        string Name { get; set; }
        string Params { get; set; }
        string ReturnDataTypeFullName { get; set; }
        int ReturnDataTypeColumnSize { get; set; }
        int ReturnDataTypeDecimalPlaces { get; set; }
        string SQL { get; set; }
    }

    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface IColumnInfo
    {
        string ColumnName { get; set; }
        string DataTypeFullName { get; set; }
        int ColumnSize { get; set; }
        string DefaultValue { get; set; }
        bool AllowNull { get; set; }
        bool AutoValue { get; set; }
        int ColumnDecimalPlaces { get; set; }
        int Position { get; set; }
        bool Equals(IColumnInfo other);
        bool Equals(IColumnInfo other, bool ignoreNullable);
        bool Equals(IColumnInfo x, IColumnInfo y, bool ignoreNullable);
    }

    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface IIndexInfo
    {
        string TableName { get; set; }
        string IndexName { get; set; }
        bool Unique { get; set; }
        bool PrimaryKey { get; set; }
        bool Clustered { get; set; }
        bool Spatial { get; set; }
        Bounds Bounds { get; set; }
        List<IColumnInfo> ColumnInfos { get; }
    }


    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface ITableInfo
    {
        string TableName { get; set; }
        string TableSchema { get; set; }
        IIndexInfo PrimaryKey { get; set; }
        bool AutoColumns { get; set; }
        string AutoColumnsTableName { get; set; }
        #region "xml zeugs"
        /// <summary>
        /// All four collections are get-only, so the implementation owns the list instances and
        /// loaders add entries to them in place.
        /// </summary>
        List<IColumnInfo> ColumnInfos { get; }
        List<IIndexInfo> IndexInfos { get; }
        List<IRelationShipInfo> RelationShipInfos { get; }
        List<ITriggerInfo> TriggerInfos { get; }
        #endregion

        /// <summary>
        /// These methods look up columns by name; how a missing name or a difference in letter case
        /// is handled is left to the implementation.
        /// </summary>
        bool ContainsColumn(string columnName);
        IColumnInfo GetColumnInfo(string columnName);
        List<string> GetColumnNames();
    }
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface ITriggerInfo
    {
        string TableName { get; set; }
        string SchemaName { get; set; }
        /// <summary>
        /// This may hold several events combined as flags.
        /// </summary>
        TriggerType TriggerType { get; set; }
        string TriggerFunction { get; set; }
        string TriggerName { get; set; }
        
    }

    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public interface IViewInfo
    {
        string ViewName { get; set; }
        string ViewSchema { get; set; }
        IIndexInfo PrimaryKey { get; set; }
        string ViewSql { get; set; }
        bool SchemaBinding { get; set; }
        bool AutoColumns { get; set; }
        string AutoColumnsTableName { get; set; }
    }
}
