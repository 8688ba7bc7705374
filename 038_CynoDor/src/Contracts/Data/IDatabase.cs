/*
 * Declares the contracts for reaching and using a relational database. IDbSettings carries the
 * connection details. IDatabase exposes those settings through DbSet and declares querying, schema
 * inspection, schema changes, transactions and creation of database objects. Parameterised
 * commands pair a command text with a System.Data.CommandType and a list of the nested
 * DataParameter name/value pairs.
 */
using CynoDor.Contracts.Data.Tables;
using System;
using System.Collections.Generic;
using System.Data;

namespace CynoDor.Contracts.Data
{
	/// <summary>
	/// Read-only connection settings, marked CLS-compliant so any CLS language can consume the
	/// interface.
	/// </summary>
	[System.CLSCompliant(true)]
	public interface IDbSettings
	{
		string Server { get; }
		string Database { get; }
		string UserName { get; }
		string Password { get; }
		bool IntegratedSecurity { get; }
		/// <summary>
		/// Extra connection settings as name/value string pairs beyond the fixed properties; since
		/// a List is returned, holders of it can add or remove entries.
		/// </summary>
		List<DbParameter> AdditionalParameters { get; }
		int AutoId { get; }

		/// <summary>
		/// Plain mutable pair of strings; the constructor sets both, and the properties allow later
		/// changes without any checks.
		/// </summary>
		public class DbParameter
		{
			private string _Name;
			private string _Value;

			public string Name
			{
				get { return _Name; }
				set { _Name = value; }
			}

			public string Value
			{
				get { return _Value; }
				set { _Value = value; }
			}

			public DbParameter(string name, string value)
			{
				_Name = name;
				_Value = value;
			}
		}
	} //// ==  interface IDbSettings

	/// <summary>
	/// Database access contract: the settings are read-only through DbSet, while Timeout has a
	/// setter and may hold no value (null).
	/// </summary>
	public interface IDatabase
	{
		int? Timeout { get; set; }
		IDbSettings DbSet { get; }
		bool HasTransaction { get; }

		bool DataBaseExists(string databaseName);
		DataTable GetDataTable(string tableName);
		/// <summary>
		/// Callers that omit addKey get the same call as passing true.
		/// </summary>
		DataTable GetDataTable(string tableName, string query, bool addKey = true);
		DataTable GetDataTable(string tableName, string cmdText, CommandType cmdTyp, List<DataParameter> @params, bool addKey = true);
		bool TableExists(string tableName, string schema = "");
		string GetTableTypeDescription(string tableName, string schema = "");
		IEnumerable<ITable> GetTables(string schema = "");
		IEnumerable<IColumn> GetColumns(string tableName, string schema = "");
		List<string> GetColumnList(string tableName, string schema = "");
		bool ColumnExists(string tableName, string columnName, string schema = "");
		string GetColumnDataType(string tableName, string columnName, string schema = "");
		ITableInfo GetTableInfo(string tableName, string schema = "");
		string GetTableSize(string tableName, string schema = "");

		string Hq(string value);
		string HandleDate(string value);
		string HandleColumnName(string value);
		string HandleTableName(string tableName);
		string HandleTableName(string schema, string tableName);
		string CreateSqlValue(string tableName, string colName, string val);
		string GetSchemaName(string tableName);
		DataTable GetSchemaTable(string tableName, string schema = "");

		List<string> GetList(string query);
		List<string> GetList(string cmdText, CommandType cmdTyp, List<DataParameter> @params);
		IEnumerable<object> GetEnumerable(string query);
		object ExecuteScalar(string query);
		object ExecuteScalar(string cmdText, CommandType cmdTyp, List<DataParameter> @params);

		int ExecuteNonQuery(string query);

		/// <summary>
		/// Ausführung einer Query
		/// </summary>
		/// <param name="cmdText">SQL Query als string</param>
		/// <param name="cmdTyp">Primär für Stored Procedures</param>
		/// <param name="params">Paramter für Stored Procedures</param>
		/// <returns>Anzahl der betroffenen Datensätze</returns>
		int ExecuteNonQuery(string cmdText, CommandType cmdTyp, List<DataParameter> @params);

		/// <summary>
		/// Ausführung einer Query
		/// </summary>
		/// <param name="cmdText">SQL Query als string</param>
		/// <param name="cmdTyp">Primär für Stored Procedures</param>
		/// <param name="timeoutVal">Timeoutwert zur Übersteuerung des Defaultwertes</param>
		/// <param name="params">Paramter für Stored Procedures</param>
		/// <returns>Anzahl der betroffenen Datensätze</returns>
		int ExecuteNonQuery(string cmdText, CommandType cmdTyp, int? timeoutVal, List<DataParameter> @params);

		bool UpdateDataTable(DataTable dt);
		bool UpdateDataSet(DataSet ds);
		void CreateTable(ITableInfo tableInfo);
		void CreateTable(DataTable table);
		/// <summary>
		/// The column list is passed by ref, so an implementation may replace the caller's list
		/// variable itself, not just its contents.
		/// </summary>
		void CreateTable(DataTable table, ref List<string> colList);
		void AddColumn(string tableName, IColumnInfo columnInfo, string schema = "");
		void DropColumn(string tableName, string columnName, string schema = "");
		void AlterColumn(string tableName, IColumnInfo columnInfo, string schema = "");
		/// <summary>
		/// Transaction control; HasTransaction is the read-only flag callers can check before
		/// committing or rolling back.
		/// </summary>
		void BeginTransaction();
		void CommitTransaction();
		void RollbackTransaction();
		List<string> GetPrimaryKeyColumnNames(string tableName, string schema = "");
		List<string> GetPrimaryKeyColumnNames(IIndexInfo indexInfo);
		bool IndexExists(IIndexInfo indexInfo);
		void CreateIndex(IIndexInfo indexInfo);
		void DropIndex(IIndexInfo indexInfo);
		void CreateDataBase(string databaseName);
		void CreateRelationShip(IRelationShipInfo relInfo);
		void DropRelationShip(IRelationShipInfo relInfo);
		void DropRelationShip(List<IRelationShipInfo> relInfos);
		bool RelationShipExists(IRelationShipInfo relInfo);

		void CreateTrigger(ITriggerInfo trigInfo);
		void DropTrigger(ITriggerInfo trigInfo);
		void CreateView(IViewInfo viewInfo);
		void DropView(IViewInfo viewInfo);

		void DropTable(string tableName, string schema = "");
		string DefaultSchema();

		/// <summary>
		/// Mutable name/value pair used by the parameterised overloads; Value is typed object so a
		/// value of any type can be passed.
		/// </summary>
		public class DataParameter
		{
			private string _Name;
			private object _Value;

			public string Name
			{
				get { return _Name; }
				set { _Name = value; }
			}

			public object Value
			{
				get { return _Value; }
				set { _Value = value; }
			}

			/// <summary>
			/// Leaves Name and Value null until they are set through the properties.
			/// </summary>
			public DataParameter()
			{
			}

			public DataParameter(string paramName, object paramValue)
			{
				Name = paramName;
				Value = paramValue;
			}
		}

		/// <summary>
		/// The params array lets callers pass any number of string arguments, including none, which
		/// arrives as an empty array.
		/// </summary>
		string GetExpression(CynoDor.Contracts.Gis.IGisData.DbExpression expression, params string[] arguments);
		void CreateStoredProcedure(IStoredProcedureInfo procInfo);
		void DropStoredProcedure(IStoredProcedureInfo procInfo);
		void CreateFunction(IFunctionInfo info);
		void DropFunction(IFunctionInfo info);
	}
}
