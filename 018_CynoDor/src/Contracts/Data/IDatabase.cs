/*
 * Declares the database access contract. It reads rows into DataTables, lists and scalars,
 * inspects tables, columns and schemas, and changes structure: tables, columns, indexes,
 * relationships, triggers, views, procedures and functions. It also runs transactions and quotes
 * names and values for SQL text. Most table and column members take an optional schema that
 * defaults to an empty string, so callers may pass only a table name. Parameterised overloads pair
 * a command text and CommandType with a list of DataParameter name/value pairs, while plain-string
 * overloads take the whole SQL text.
 */
using System;
using System.Collections.Generic;
using System.Data;
using CynoDor.Contracts.Gis;

namespace CynoDor.Contracts.Data
{
  public interface IDatabase
  {
    #region Properties

    /// <summary>
    /// Gibt oder schreibt den Timeoutwert
    /// </summary>
    /// <value>The timeout.</value>
    int? Timeout { get; set; }

    /// <summary>
    /// Connection settings (server, database, credentials, extra parameters), exposed read-only.
    /// </summary>
    IDbSettings DbSet { get; }

    bool HasTransaction { get; }

    #endregion Properties

    #region Connection State (Abfragen)

    bool DataBaseExists(string databaseName);

    #endregion Connection State (Abfragen)

    #region Daten (Abfragen)

    DataTable GetDataTable(string tableName);

    /// <summary>
    /// addKey defaults to true, so callers get the implementation's key handling unless they pass
    /// false.
    /// </summary>
    DataTable GetDataTable(string tableName, string query, bool addKey = true);

    /// <summary>
    /// cmdTyp is the ADO.NET CommandType, so cmdText is either SQL text or a stored procedure name,
    /// with values supplied separately in the parameter list.
    /// </summary>
    DataTable GetDataTable(string tableName, string cmdText, CommandType cmdTyp, List<DataParameter> @params, bool addKey = true);

    #endregion Daten (Abfragen)

    #region Tabellen (Abfragen)

    bool TableExists(string tableName, string schema = "");

    string GetTableTypeDescription(string tableName, string schema = "");

    IEnumerable<ITable> GetTables(string schema = "");

    IEnumerable<IColumn> GetColumns(string tableName, string schema = "");

    List<String> GetColumnList(string tableName, string schema = "");

    #endregion Tabellen (Abfragen)

  #region Spalten (Abfragen)

    bool ColumnExists(string tableName, string columnName, string schema = "");

    string GetColumnDataType(string tableName, string columnName, string schema = "");

    ITableInfo GetTableInfo(string tableName, string schema = "");

    #endregion Spalten (Abfragen)

    #region Größen

    string GetTableSize(string tableName, string schema = "");

    #endregion Größen

    #region Sonstiges

    string Hq(string value);

    string HandleDate(string value);

    string HandleColumnName(string value);

    String HandleTableName(string tableName);

    String HandleTableName(String schema, String tableName);

    string CreateSqlValue(string tableName, string colName, string val);

    String GetSchemaName(String tableName);

    DataTable GetSchemaTable(string tableName, string schema = "");

    #endregion Sonstiges

    #region ExecuteQuery (Abfragen)

    List<string> GetList(string query);

    List<string> GetList(string cmdText, CommandType cmdTyp, List<DataParameter> @params);

    IEnumerable<Object> GetEnumerable(string query);

    object ExecuteScalar(string query);

    object ExecuteScalar(string cmdText, CommandType cmdTyp, List<DataParameter> @params);

    int ExecuteNonQuery(string query);

    int ExecuteNonQuery(string cmdText, CommandType cmdTyp, List<DataParameter> @params);

    /// <summary>
    /// The only overload with a per-call timeout; timeoutVal is nullable, so a call can leave it
    /// unset.
    /// </summary>
    int ExecuteNonQuery(string cmdText, CommandType cmdTyp, int? timeoutVal, List<DataParameter> @params);

    #endregion ExecuteQuery (Abfragen)

    #region Update

    bool UpdateDataTable(DataTable dt);

    bool UpdateDataSet(DataSet ds);

    #endregion Update

    #region Struktur ändern

    void CreateTable(ITableInfo tableInfo);

    void CreateTable(DataTable table);

    /// <summary>
    /// colList is passed by ref, so the implementation may replace the caller's list instead of
    /// only filling it.
    /// </summary>
    void CreateTable(System.Data.DataTable table, ref List<string> colList);

    void AddColumn(string tableName, IColumnInfo columnInfo, string schema = "");

    void DropColumn(string tableName, string columnName, string schema = "");

    void AlterColumn(string tableName, IColumnInfo columnInfo, string schema = "");

    /// <summary>
    /// Opens the transaction that CommitTransaction or RollbackTransaction later ends.
    /// </summary>
    void BeginTransaction();

    void CommitTransaction();

    void RollbackTransaction();

    List<String> GetPrimaryKeyColumnNames(String tableName, String schema = "");

    /// <summary>
    /// Overload that takes table and schema from an IIndexInfo instead of separate strings.
    /// </summary>
    List<String> GetPrimaryKeyColumnNames(IIndexInfo indexInfo);

    bool IndexExists(IIndexInfo indexInfo);

    void CreateIndex(IIndexInfo indexInfo);

    void DropIndex(IIndexInfo indexInfo);

    void CreateDataBase(string databaseName);

    #endregion Struktur ändern

    #region Relations (Verbindungen)

    void CreateRelationShip(IRelationShipInfo relInfo);

    //* Brief : Führt DropRelationShip mit RelationShipInfo als Parameter aus
    //* Param : relInfo Die RelationshipInfo ausfüllen
    void DropRelationShip(IRelationShipInfo relInfo);

    //* Brief : Führt DropRelationShip mit RelationshipInfoListe als Parameter aus
    //* Param : relInfos Die RelationshipInfoListe mit infos auffüllen
    //* Anmerkung : Die etwas robustere Version
    void DropRelationShip(List<IRelationShipInfo> relInfos);

    bool RelationShipExists(IRelationShipInfo relInfo);

    #endregion Relations (Verbindungen)

    #region Trigger

    void CreateTrigger(ITriggerInfo trigInfo);

    void DropTrigger(ITriggerInfo trigInfo);

    #endregion Trigger

    #region Sicht

    void CreateView(IViewInfo viewInfo);

    void DropView(IViewInfo viewInfo);

    #endregion Sicht

    #region Tabelle

    void DropTable(String tableName, string schema = "");

    #endregion Tabelle

    #region AdditionalDbQueries (Abfragen)

    String DefaultSchema();

    /// <summary>
    /// arguments is a params array, so callers can list the expression's operands inline or pass
    /// none.
    /// </summary>
    string GetExpression(IGisData.DbExpression expression, params string[] arguments);

    #endregion AdditionalDbQueries (Abfragen)

  #region Stored Procedures

    void CreateStoredProcedure(IStoredProcedureInfo procInfo);

    void DropStoredProcedure(IStoredProcedureInfo procInfo);

    #endregion Stored Procedures

  #region Functions

    void CreateFunction(IFunctionInfo info);

    void DropFunction(IFunctionInfo info);

    #endregion Functions

  #region Subklasse DataParameter

    /// <summary>
    /// Name/value pair for the parameterised overloads above; it only stores the two values and
    /// does no validation or conversion.
    /// </summary>
    public class DataParameter
    {
      String _Name;
      object _Value;

      public String Name { get { return _Name; } set { _Name = value; } }
      public Object Value { get { return _Value; } set { _Value = value; } }

      /// <summary>
      /// Leaves Name and Value null until they are set, which suits object initializers.
      /// </summary>
      public DataParameter()
      {
      }

      /// <summary>
      /// Assigns through the properties, which write straight to the backing fields.
      /// </summary>
      public DataParameter(String paramName, Object paramValue)
      {
        Name = paramName;
        Value = paramValue;
      }
    }

    #endregion Subklasse DataParameter
  }
}
