/*
 * Gives the program Oracle database access: it runs SQL text or procedures, reads Oracle's data
 * dictionary for tables, views, columns and keys, builds and issues DDL, and writes DataTable
 * changes back through adapter-generated commands. Most operations get a connection from
 * OpenConnection and hand it back to CloseConnection. Those two branch on the shared _transaction
 * field: with no transaction they open and close a connection per call, and during one they reuse
 * the transaction's open connection. That connection stays open until CommitTransaction or
 * RollbackTransaction ends the transaction. Dictionary lookups upper-case names and quote them
 * with Hq, and unqualified names get an owner from GetSchema.
 */
using Devart.Data.Oracle;
using DataTools;
using CynoDor.Contracts.Data;
using CynoDor.Contracts.Gis;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using CynoDor.Contracts.Registry;

namespace CynoDor.Data.Oracle
{

    /// <summary>
    /// Each instance carries at most one transaction at a time; BeginTransaction refuses a second
    /// one while the first is still open.
    /// </summary>
    [ComVisible(false)]
    public class OraDatabase : IDatabase
    {
        #region Constructor

        public const string TypeString = "Oracle";

        /// <summary>
        /// Instance-wide command timeout fallback; only ExecuteScalar reads it, and only when the
        /// caller passes no timeout of its own. Null leaves the provider's default in place.
        /// </summary>
        private int? _Timeout;
        /// <summary>
        /// This field and _DbSet hold the same settings object from the constructor: this one typed
        /// for Oracle-specific members such as the connection, schema and Unicode flag, the other
        /// exposed as the contract type through get_DbSet.
        /// </summary>
        private OraSettings _DbSettings = null;
        private IDbSettings _DbSet = null;
        /// <summary>
        /// Non-null exactly while a transaction is open; OpenConnection, CloseConnection and
        /// command setup all branch on it, so it decides connection lifetime for the whole
        /// instance.
        /// </summary>
        private OracleTransaction _transaction = null;

        public OraDatabase(OraSettings oracleSettings)
        {
            _DbSettings = oracleSettings;
            _DbSet = oracleSettings;
        }

        public OraDatabase(OraSettings oracleSettings, int timeout) : this(oracleSettings) => Timeout = timeout;

        /// <summary>
        /// With hasTransaction true, the connection is opened and the transaction started inside
        /// the constructor, so a connection failure surfaces as a constructor exception and the new
        /// instance already holds an open connection.
        /// </summary>
        public OraDatabase(OraSettings oracleSettings, bool hasTransaction) : this(oracleSettings)
        {
            if (hasTransaction)
                BeginTransaction();
        }

        #endregion Constructor

        #region Properties

        public int? Timeout
        {
            get => _Timeout;
            set => _Timeout = value;
        }

        private OraSettings DbSettings => _DbSettings;

        public IDbSettings get_DbSet() => _DbSet;

        public bool HasTransaction => _transaction.IsNotNull();

        #endregion Properties

        #region Helper

        /// <summary>
        /// Inside a transaction this returns the transaction's already open connection so every
        /// command shares it; otherwise it opens the connection supplied by the settings, and the
        /// caller must hand it back to CloseConnection.
        /// </summary>
        private OracleConnection OpenConnection()
        {
            if (_transaction.IsNull())
            {
                OracleConnection conn = DbSettings.OracleConnectionDirect;
                conn.Open();
                return conn;
            }
            else
            {
                return _transaction.Connection;
            }
        }

        private bool CloseConnection(ref OracleConnection con) => CloseConnection(ref con, false);

        /// <summary>
        /// Returns false and leaves the connection alone while a transaction is active, because
        /// closing would pull the connection out from under the transaction. Otherwise closes an
        /// open connection, optionally clears all Oracle connection pools, nulls the caller's
        /// variable through ref and returns true, also when it was null or already closed.
        /// </summary>
        private bool CloseConnection(ref OracleConnection con, bool closePool)
        {
            if (_transaction.IsNull())
            {
                if (con.IsNotNull())
                {
                    if (con.State == ConnectionState.Open)
                    {
                        con.Close();
                        if (closePool)
                            OracleConnection.ClearAllPools();
                    }
                    con = null;
                }
                return true;
            }
            return false;
        }

        #endregion Helper

        /// <summary>
        /// Standard-SQL zum Abfragen einer Tabelle <br/>
        /// SELECT * FROM [tableName]
        /// </summary>
        /// <param name="tableName">Tabelle, die vollständig gelesen werden soll</param>
        /// <param name="schema">optional eigener Schema-Name</param>
        /// <returns>SQL zum vollständigen Lesen der Tabelle.</returns>
        public string GetSelectAllQuery(string tableName, string schema) => $"select * from {HandleTableName(schema, tableName)}";

        /// <summary>
        /// Passes an empty query, which the main overload turns into a select-all on the table in
        /// the default schema.
        /// </summary>
        [Obsolete("Nicht benutzen -> ohne Schema")]
        public DataTable GetDataTable(string tableName) => GetDataTable(tableName, "");

        /// <summary>
        /// Text command without parameters; addKey defaults to true, so key information is loaded
        /// with the rows.
        /// </summary>
        public DataTable GetDataTable(string tableName, string query, bool addKey = true) => GetDataTable(tableName, query, CommandType.Text, null, addKey);

        /// <summary>
        /// An empty cmdText is replaced by a select-all built from tableName and the default
        /// schema; for example tableName emp with configured schema hr becomes select * from
        /// HR.EMP.
        /// </summary>
        public DataTable GetDataTable(string tableName, string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params, bool addKey = true)
        {
            OracleDataAdapter dataAdapter = null;
            OracleConnection OraConn = null;

            try
            {
                if (StringExtensions.IsEmpty(cmdText, true))
                    cmdText = GetSelectAllQuery(tableName, GetSchema(""));

                OraConn = OpenConnection();
                OracleCommand oraCommand = OraConn.CreateCommand();
                oraCommand.CommandType = cmdTyp;
                oraCommand.Transaction = _transaction;
                oraCommand.CommandText = cmdText;

                // Parameters are bound by name with only their value; no explicit Oracle type is
                // set on them.
                if (@params.IsNotNull())
                    oraCommand.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

                dataAdapter = new OracleDataAdapter(oraCommand);

                // AddWithKey makes Fill also read primary key information, so the filled table
                // carries the database table's key.
                if (addKey)
                    dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                dataAdapter.SelectCommand.Transaction = _transaction;
                var dt = new DataTable();
                // Initialization and load mode are opened around Fill and closed again in reverse
                // order once the table name is set.
                dt.BeginInit();
                dt.BeginLoadData();
                dataAdapter.Fill(dt);
                // TableName is assigned after Fill so that later calls such as UpdateDataTable,
                // which builds its SELECT from TableName, address the right table.
                dt.TableName = tableName;
                dt.EndLoadData();
                dt.EndInit();
                return dt;
            }
            catch (Exception ex)
            {
                // The failing SQL text is appended to the message so the caller sees the
                // statement; the original exception stays as InnerException.
                throw new Exception($"{ex.Message}{Environment.NewLine}{cmdText}", ex);
            }
            finally
            {
                // Runs on success and failure alike; inside a transaction CloseConnection leaves
                // the shared connection open.
                if (dataAdapter.IsNotNull())
                    dataAdapter.Dispose();

                CloseConnection(ref OraConn);
            }
        }

        public object ExecuteScalar(string query) => ExecuteScalar(query, CommandType.Text, null);

        public object ExecuteScalar(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params) => ExecuteScalar(cmdText, cmdTyp, null, @params);

        /// <summary>
        /// Timeout precedence is the timeoutVal argument, then the instance Timeout, else the
        /// provider default; for example timeoutVal null with Timeout 30 sets 30 seconds. Unlike
        /// ExecuteNonQuery, exceptions here propagate without the SQL text added.
        /// </summary>
        public object ExecuteScalar(string cmdText, CommandType cmdTyp, int? timeoutVal, List<IDatabase.DataParameter> @params)
        {
            OracleCommand oraCommand = null;
            OracleConnection OraConn = null;
            try
            {
                OraConn = OpenConnection();
                oraCommand = OraConn.CreateCommand();

                if (timeoutVal.HasValue)
                    oraCommand.CommandTimeout = timeoutVal.Value;
                else if (Timeout.HasValue)
                    oraCommand.CommandTimeout = Timeout.Value;

                oraCommand.CommandType = cmdTyp;
                oraCommand.Transaction = _transaction;
                oraCommand.CommandText = cmdText;

                if (@params.IsNotEmpty())
                    oraCommand.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

                // Returns the first column of the first row; callers such as TableExistsBase
                // convert the result with a fallback value.
                return oraCommand.ExecuteScalar();
            }
            finally
            {
                if (oraCommand.IsNotNull())
                    oraCommand.Dispose();

                CloseConnection(ref OraConn);
            }
        }

        public int ExecuteNonQuery(string query) => ExecuteNonQuery(query, CommandType.Text, null);

        /// <summary>
        /// With ignoreError true any exception is swallowed and reported as 0 rows, so the caller
        /// cannot tell a failure from a statement that touched nothing. DropTable and DropView rely
        /// on this.
        /// </summary>
        public int ExecuteNonQuery(string query, bool ignoreError)
        {
            try
            {
                return ExecuteNonQuery(query, CommandType.Text, null);
            }
            catch (Exception)
            {
                if (ignoreError)
                    return 0;
                else
                    throw;
            }
        }

        public int ExecuteNonQuery(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            OracleCommand oraCommand = null;
            OracleConnection OraConn = null;

            try
            {
                OraConn = OpenConnection();

                oraCommand = OraConn.CreateCommand();
                oraCommand.CommandType = cmdTyp;
                oraCommand.Transaction = _transaction;
                oraCommand.CommandText = cmdText;

                if (@params.IsNotEmpty())
                    oraCommand.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

                // Returns the affected-row count reported by the provider.
                return oraCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new Exception($"{ex.Message}{Environment.NewLine}{cmdText}", ex);
            }
            finally
            {
                if (oraCommand.IsNotNull())
                    oraCommand.Dispose();

                CloseConnection(ref OraConn);
            }
        }

        public int ExecuteNonQueryBatch(string query) => ExecuteNonQueryBatch(query, CommandType.Text, null);

        /// <summary>
        /// Splits cmdText on each ';' and runs the non-empty pieces in order on one command and
        /// connection, each with the same parameter collection; the first piece that throws stops
        /// the rest. Example: "A;B;" runs A, then B, and skips the empty trailing piece.
        /// </summary>
        public int ExecuteNonQueryBatch(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            OracleCommand oraCommand = null;
            OracleConnection OraConn = null;

            try
            {
                OraConn = OpenConnection();
                oraCommand = OraConn.CreateCommand();
                oraCommand.CommandType = cmdTyp;
                oraCommand.Transaction = _transaction;

                if (@params.IsNotEmpty())
                    oraCommand.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

                var queries = cmdText.Split(';');
                for (var i = 0; i <= queries.Length - 1; i++)
                {
                    var q = queries[i];
                    if (q.IsNotEmpty())
                    {
                        oraCommand.CommandText = q;
                        oraCommand.ExecuteNonQuery();
                    }
                }

                // Returns 1 regardless of how many pieces ran or rows changed, so the result only
                // signals that no piece threw.
                return 1;
            }
            catch (Exception ex)
            {
                throw new Exception($"{ex.Message}{Environment.NewLine}{cmdText}", ex);
            }
            finally
            {
                if (oraCommand.IsNotNull())
                    oraCommand.Dispose();

                CloseConnection(ref OraConn);
            }
        }

        /// <summary>
        /// True when the name matches either a base table or a view owned by the resolved schema;
        /// tables are checked first.
        /// </summary>
        public bool TableExists(string tableName, string schema = "") => TableExistsBase(tableName, schema) || TableExistsView(tableName, schema);

        public bool TableExistsBase(string tableName, string schema = "")
        {
            // Unquoted Oracle identifiers are stored upper-case in the dictionary, so name and
            // owner are upper-cased and quoted with Hq. ConvertToInt falls back to -1 for an
            // unconvertible result, which reads as not found.
            var sql = $"SELECT COUNT(*) FROM ALL_TABLES WHERE TABLE_NAME = {Hq(tableName.ToUpper())} AND OWNER = {Hq(GetSchema(schema).ToUpper())}";
            return ObjectExtensions.ConvertToInt(ExecuteScalar(sql), -1) > 0;
        }

        public bool TableExistsView(string tableName, string schema = "")
        {
            var sql = $"SELECT COUNT(*) FROM ALL_VIEWS WHERE VIEW_NAME = {Hq(tableName.ToUpper())} AND OWNER = {Hq(GetSchema(schema).ToUpper())}";
            return ObjectExtensions.ConvertToInt(ExecuteScalar(sql), -1) > 0;
        }

        /// <summary>
        /// An iterator: nothing runs until enumeration starts, and the connection and reader stay
        /// open until the loop ends or the enumerator is disposed, when the finally block closes
        /// them. An enumeration abandoned without Dispose keeps them open.
        /// </summary>
        public IEnumerable<ITable> GetTables(string schema = "")
        {
            OracleConnection OraConn = null;
            IDataReader dr = null;

            try
            {
                // Tables and views of the one owner are merged by UNION, tagged BASE TABLE or
                // VIEW, and sorted by name.
                var sql = $"(SELECT TABLE_NAME AS TABLE_NAME, OWNER AS TABLE_SCHEMA, 'BASE TABLE' AS TABLE_TYPE FROM ALL_TABLES WHERE OWNER = {Hq(GetSchema(schema).ToUpper())}) UNION (SELECT VIEW_NAME AS TABLE_NAME, OWNER AS TABLE_SCHEMA, 'VIEW' AS TABLE_TYPE FROM ALL_VIEWS WHERE OWNER = {Hq(GetSchema(schema).ToUpper())}) ORDER BY TABLE_NAME";
                OraConn = OpenConnection();
                var oraCommand = OraConn.CreateCommand();
                oraCommand.CommandType = CommandType.Text;
                oraCommand.Transaction = _transaction;
                oraCommand.CommandText = sql;
                dr = oraCommand.ExecuteReader();
                while (dr.Read())
                    yield return new OraTable() { Name = dr.GetString("TABLE_NAME", ""), Schema = dr.GetString("TABLE_SCHEMA", ""), TableTypeName = dr.GetString("TABLE_TYPE", "") };
            }
            finally
            {
                if (dr.IsNotNull())
                {
                    if (!dr.IsClosed)
                        dr.Close();

                    dr.Dispose();
                }
                CloseConnection(ref OraConn);
            }
        }

        /// <summary>
        /// Also lazy, so schema resolution and the connection happen on the first MoveNext. The
        /// using wraps the connection only when no transaction is active; using on null disposes
        /// nothing, which keeps the transaction's connection open.
        /// </summary>
        public IEnumerable<IColumn> GetColumns(string tableName, string schema = "")
        {
            string sql;
            int ord = 0;
            string schemaName = GetSchema(schema);
            OracleConnection OraConn = OpenConnection();
            using (_transaction.IsNull() ? OraConn : null)
            {
                using (OracleCommand oraCommand = OraConn.CreateCommand())
                {
                    sql = $"SELECT COLUMN_NAME, DATA_TYPE, DATA_LENGTH, DATA_PRECISION, DATA_SCALE FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = {Hq(tableName.ToUpper())} AND OWNER = {Hq(schemaName.ToUpper())} ORDER BY Column_ID";
                    // The key lookup runs through GetList before this reader opens, and GetList
                    // closes its reader first. Only the first key column by position is compared,
                    // so in a composite key just that column gets IsPrimaryKey.
                    string pkColName = GetPrimaryKeyColumnNames(tableName, schemaName).FirstOrDefault();
                    oraCommand.CommandText = sql;
                    using (OracleDataReader dr = oraCommand.ExecuteReader(CommandBehavior.Default))
                    {
                        while (dr.Read())
                        {
                            int length = 0;
                            int decplaces = 0;
                            string columnName = dr.GetString("COLUMN_NAME");
                            string dataType = dr.GetString("DATA_TYPE");
                            bool isPrimaryKey = columnName == pkColName ? true : false;
                            // Size comes from different dictionary columns by type family:
                            // character and geometry types use DATA_LENGTH, numeric types
                            // DATA_PRECISION and DATA_SCALE, date types DATA_LENGTH. Any other
                            // type keeps 0 for both length and decimal places.
                            switch (dataType.ToLower())
                            {
                                case "varchar2":
                                case "nvarchar2":
                                case "char":
                                case "varchar":
                                case "sdo_geometry":
                                case "nvarchar":
                                case "nchar":
                                case "st_annotation_text":
                                    {
                                        length = dr.GetInt32("DATA_LENGTH");
                                        break;
                                    }

                                case "number":
                                case "decimal":
                                case "int":
                                case "float":
                                    {
                                        length = dr.GetInt32("DATA_PRECISION");
                                        decplaces = dr.GetInt32("DATA_SCALE");
                                        break;
                                    }

                                case "date":
                                case "datetime":
                                case "datetime2":
                                    {
                                        length = dr.GetInt32("DATA_LENGTH");
                                        break;
                                    }
                            }

                            // DefaultOrder counts from 0 in COLUMN_ID order, so the third column
                            // gets 2.
                            yield return new OraColumn()
                            {
                                IsPrimaryKey = isPrimaryKey,
                                Name = columnName,
                                DisplayName = columnName,
                                DataType = dataType,
                                DataTypeLength = length,
                                DataTypeDecimalplaces = decplaces,
                                DefaultOrder = ord
                            };
                            ord += 1;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Materializes the lazy GetColumns, so the connection is released before the list is
        /// returned.
        /// </summary>
        public List<string> GetColumnList(string tableName, string schema = "") => GetColumns(tableName, schema).Select(c => c.Name).ToList();

        /// <summary>
        /// Same query and type mapping as GetColumns, narrowed to one column name; returns the
        /// first row found with DefaultOrder -1, or null when the column does not exist. The early
        /// return still disposes reader, command and, outside a transaction, the connection.
        /// </summary>
        public IColumn GetColumn(string tableName, string columnName, string schema = "")
        {
            string sql;
            string schemaName = GetSchema(schema);
            OracleConnection OraConn = OpenConnection();
            using (_transaction.IsNull() ? OraConn : null)
            {
                using (OracleCommand oraCommand = OraConn.CreateCommand())
                {
                    sql = $"SELECT COLUMN_NAME, DATA_TYPE, DATA_LENGTH, DATA_PRECISION, DATA_SCALE FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = {Hq(tableName.ToUpper())} AND OWNER = {Hq(schemaName.ToUpper())} AND COLUMN_NAME = {Hq(columnName.ToUpper())}";
                    string pkColName = GetPrimaryKeyColumnNames(tableName, schemaName).FirstOrDefault();
                    oraCommand.CommandText = sql;
                    using (OracleDataReader dr = oraCommand.ExecuteReader(CommandBehavior.Default))
                    {
                        while (dr.Read())
                        {
                            int length = 0;
                            int decplaces = 0;
                            string colName = dr.GetString("COLUMN_NAME");
                            string dataType = dr.GetString("DATA_TYPE");
                            bool isPrimaryKey = colName == pkColName ? true : false;
                            switch (dataType.ToLower())
                            {
                                case "varchar2":
                                case "nvarchar2":
                                case "char":
                                case "varchar":
                                case "sdo_geometry":
                                case "nvarchar":
                                case "nchar":
                                case "st_annotation_text":
                                    {
                                        length = dr.GetInt32("DATA_LENGTH");
                                        break;
                                    }

                                case "number":
                                case "decimal":
                                case "int":
                                case "float":
                                    {
                                        length = dr.GetInt32("DATA_PRECISION");
                                        decplaces = dr.GetInt32("DATA_SCALE");
                                        break;
                                    }

                                case "date":
                                case "datetime":
                                case "datetime2":
                                    {
                                        length = dr.GetInt32("DATA_LENGTH");
                                        break;
                                    }
                            }

                            return new OraColumn()
                            {
                                IsPrimaryKey = isPrimaryKey,
                                Name = colName,
                                DisplayName = colName,
                                DataType = dataType,
                                DataTypeLength = length,
                                DataTypeDecimalplaces = decplaces,
                                DefaultOrder = -1
                            };
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// switch(true) with guards: a case matches when its lookup returns true, so a table wins
        /// over a view and Unknown results when neither exists. The view lookup only runs when the
        /// table lookup is false.
        /// </summary>
        public DbTableType GetTableType(string tblName, string schema = "")
        {
            switch (true)
            {
                case var @case when @case == TableExistsBase(tblName, schema):
                    {
                        return DbTableType.Table;
                    }

                case var case1 when case1 == TableExistsView(tblName, schema):
                    {
                        return DbTableType.View;
                    }

                default:
                    {
                        return DbTableType.Unknown;
                    }
            }
        }

        /// <summary>
        /// Returns the description text attached to the resolved enum value.
        /// </summary>
        public string GetTableTypeDescription(string tblName, string schema = "") => GetTableType(tblName, schema).GetEnumDescription();

        /// <summary>
        /// Throws while a transaction is active, before any connection is touched; otherwise
        /// returns the provider's metadata collection of that name over a per-call connection.
        /// </summary>
        public DataTable GetConnectionSchemaTable(string collectionName)
        {
            OracleConnection connection = null;
            try
            {
                if (_transaction.IsNotNull())
                    throw new Exception("GetSchema funktioniert nicht innerhalb einer Transaktion!");

                connection = OpenConnection();
                return connection.GetSchema(collectionName);
            }
            finally
            {
                CloseConnection(ref connection);
            }
        }

        /// <summary>
        /// Runs SELECT * with CommandBehavior.SchemaOnly, which returns column metadata without
        /// reading rows; the result has one row per column with fields such as ColumnName,
        /// DataType, AllowDBNull and ColumnSize.
        /// </summary>
        public DataTable GetSchemaTable(string tableName, string schema = "")
        {
            IDbCommand cmd = null;
            IDataReader rdr = null;
            OracleConnection cnn = null;
            try
            {
                cnn = OpenConnection();
                cmd = cnn.CreateCommand();
                // Schema and table names are upper-cased but not quoted, so both must be plain
                // identifiers.
                cmd.CommandText = $"SELECT * FROM {GetSchema(schema).ToUpper()}.{tableName.ToUpper()} ";
                cmd.Transaction = _transaction;
                rdr = cmd.ExecuteReader(CommandBehavior.SchemaOnly);

                DataTable schemaTable = rdr.GetSchemaTable();
                rdr.Close(); ;

                return schemaTable;
            }
            finally
            {
                if (rdr.IsNotNull())
                {
                    if (!rdr.IsClosed)
                        rdr.Close();

                    rdr.Dispose();
                }

                if (cmd.IsNotNull())
                    cmd.Dispose();

                CloseConnection(ref cnn);
            }
        }

        /// <summary>
        /// Liefert eine List(of String) zurück.
        /// </summary>
        /// <param name="query">SQL-String</param>
        /// <returns>List(of String). Ist nichts gefunden worden, wird eine leere Liste zurückgegeben.</returns>
        public List<string> GetList(string query) => GetList(query, CommandType.Text, null);

        /// <summary>
        /// Liefert ein List(of String) zurück.
        /// </summary>
        /// <param name="cmdText">SQL-String</param>
        /// <returns>List(of String). Ist nichts gefunden worden, wird eine leere Liste zurückgegeben.</returns>
        public List<string> GetList(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            IDataReader rdr = null;
            var list = new List<string>();
            OracleConnection OraConn = null;

            try
            {
                OraConn = OpenConnection();
                var oraCommand = OraConn.CreateCommand();
                oraCommand.CommandType = cmdTyp;
                oraCommand.Transaction = _transaction;
                oraCommand.CommandText = cmdText;

                if (@params.IsNotNull())
                    oraCommand.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

                rdr = oraCommand.ExecuteReader();
                while (rdr.Read())
                {
                    if (!rdr.IsDBNull(0))
                        list.Add(rdr[0].ToString());
                }
                return list;
            }
            finally
            {
                if (rdr.IsNotNull())
                {
                    if (!rdr.IsClosed)
                        rdr.Close();

                    rdr.Dispose();
                }

                CloseConnection(ref OraConn);
            }
        }

        public IEnumerable<object> GetEnumerable(string query) => GetEnumerable(query, CommandType.Text, null);

        /// <summary>
        /// Lazy like GetTables: the query runs on the first MoveNext and the connection closes when
        /// enumeration finishes or the enumerator is disposed. NULL first-column values are
        /// skipped; others are yielded as the provider's .NET objects.
        /// </summary>
        public IEnumerable<object> GetEnumerable(string cmdText, CommandType cmdTyp, IEnumerable<IDatabase.DataParameter> @params)
        {
            IDataReader rdr = null;
            OracleConnection OraConn = null;

            try
            {
                OraConn = OpenConnection();

                var oraCommand = OraConn.CreateCommand();
                oraCommand.CommandType = cmdTyp;
                oraCommand.Transaction = _transaction;
                oraCommand.CommandText = cmdText;

                if (@params.IsNotNull())
                    oraCommand.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

                rdr = oraCommand.ExecuteReader();
                while (rdr.Read())
                {
                    if (rdr.IsDBNull(0))
                        continue;
                    yield return rdr[0];
                }
            }
            finally
            {
                if (rdr.IsNotNull())
                {
                    if (!rdr.IsClosed)
                        rdr.Close();

                    rdr.Dispose();
                }

                CloseConnection(ref OraConn);
            }
        }

        /// <summary>
        /// Beginnt eine neue Transaktion.
        /// </summary>
        /// <exception cref="NotSupportedException"></exception>
        public void BeginTransaction()
        {
            // Checked first because OpenConnection would otherwise hand back the existing
            // transaction's connection. The connection opened here stays open and is closed only
            // by CommitTransaction or RollbackTransaction.
            if (HasTransaction)
                throw new NotSupportedException("Das DataBase-Objekt besitzt bereits eine Transaktion!");
            OracleConnection OraConn = OpenConnection();
            _transaction = OraConn.BeginTransaction();
        }

        /// <summary>
        /// Schließt die vorhandene Transaktion ab.
        /// </summary>
        public void CommitTransaction()
        {
            // Commits, closes the transaction's connection and clears the field, so later calls
            // open their own connections again. Without a transaction this does nothing; if Commit
            // throws, the field stays set.
            if (!ObjectExtensions.IsNull(_transaction))
            {
                _transaction.Commit();
                if (_transaction.Connection.IsNotNull() && _transaction.Connection.State == ConnectionState.Open)
                    _transaction.Connection.Close();
                _transaction = null;
            }
        }

        /// <summary>
        /// Bricht die aktuell laufende Transaktion ab.
        /// </summary>
        public void RollbackTransaction()
        {
            // Mirrors CommitTransaction with Rollback, in the same close-then-clear order.
            if (!ObjectExtensions.IsNull(_transaction))
            {
                _transaction.Rollback();
                if (_transaction.Connection.IsNotNull() && _transaction.Connection.State == ConnectionState.Open)
                    _transaction.Connection.Close();
                _transaction = null;
            }
        }

        /// <summary>
        /// Aktualisiert eine Datatable in der Datenbank.
        /// </summary>
        /// <param name="dt"></param>
        public bool UpdateDataTable(DataTable dt) => UpdateDataTable(dt, GetSchema(""));

        /// <summary>
        /// Aktualisiert eine Datatable in der Datenbank.
        /// </summary>
        /// <param name="dt"></param>
        public bool UpdateDataTable(DataTable dt, string schema)
        {
            // The SELECT over schema and dt.TableName feeds OracleCommandBuilder, which derives
            // the INSERT, UPDATE and DELETE commands the adapter needs; dt.TableName must
            // therefore name the target table. AcceptChanges afterwards marks all rows Unchanged,
            // so a second call writes nothing. Returns true or throws.
            OracleDataAdapter dataAdapter = null;
            OracleCommandBuilder mySqlCBuilder = null;
            OracleConnection OraConn = null;

            try
            {
                OraConn = OpenConnection();

                string sql = $"SELECT * FROM {schema.ToUpper()}.{dt.TableName.ToUpper()}";

                dataAdapter = new OracleDataAdapter(sql, OraConn);
                dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                dataAdapter.SelectCommand.Transaction = _transaction;
                mySqlCBuilder = new OracleCommandBuilder(dataAdapter);
                dt.EndInit();
                dataAdapter.Update(dt);
                dt.AcceptChanges();

                return true;
            }
            finally
            {
                if (dataAdapter.IsNotNull())
                    dataAdapter.Dispose();


                if (mySqlCBuilder.IsNotNull())
                    mySqlCBuilder.Dispose();

                CloseConnection(ref OraConn);
            }
        }

        /// <summary>
        /// Aktualisiert ein Dataset in der Datenbank.
        /// </summary>
        /// <param name="ds"></param>
        public bool UpdateDataSet(DataSet ds)
        {
            // Relations are written parent before child, so new parent rows exist before rows that
            // reference them. Example: with relation Orders to Lines and a standalone Notes table,
            // Orders and Lines are written first; the loop over all tables then covers Notes.
            foreach (DataRelation datrel in ds.Relations)
            {
                UpdateDataTable(datrel.ParentTable);
                UpdateDataTable(datrel.ChildTable);
            }

            // Tables already written in the relation pass have accepted their changes, so this
            // pass only writes what remains, and it runs only when the set still has changes.
            if (ds.GetChanges().IsNotNull())
            {
                foreach (DataTable datrel in ds.Tables)
                    UpdateDataTable(datrel);
            }

            return true;
        }

        /// <summary>
        /// Liefert True, wenn die Spalte in der Tabelle vorhanden ist.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="columnName">Spaltenname, der geprüft wird.</param>
        public bool ColumnExists(string tableName, string columnName, string schema = "")
        {
            // Works from the SchemaOnly metadata, so it queries the table itself and throws when
            // the table does not exist.
            var dt = GetSchemaTable(tableName, schema);
            dt.DefaultView.RowFilter = $"ColumnName = '{columnName}'";
            return (dt.DefaultView.Count != 0);
        }

        /// <summary>
        /// Liefert den Datentyp zu einem Feld
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="columnName"></param>
        /// <returns><see cref="String"/></returns>
        public string GetColumnDataType(string tableName, string columnName, string schema = "")
        {
            // Returns the CLR type name the provider maps the column to, such as System.String or
            // System.Decimal, not the Oracle type name; a missing column throws.
            var dt = GetSchemaTable(tableName, schema);
            dt.DefaultView.RowFilter = $"ColumnName = '{columnName}'";
            if (dt.DefaultView.Count == 0)
                throw new Exception($"Die Spalte {columnName} ist nicht vorhanden.");
            else
                return ((Type)dt.DefaultView[0]["DataType"]).FullName;
        }

        /// <summary>
        /// Builds column descriptions from the SchemaOnly metadata in column order. TableSchema
        /// keeps the argument as given, so it stays empty when the default schema was used.
        /// </summary>
        public ITableInfo GetTableInfo(string tableName, string schema = "")
        {
            DataTable dt = GetSchemaTable(tableName, schema);
            if (dt.IsNull())
                return null;

            var tableInfo = new DataTools.TableInfo()
            {
                TableName = tableName,
                TableSchema = schema
            };
            int ord = 0;
            foreach (DataRow r in dt.Rows)
            {
                DataTools.ColumnInfo ci = new DataTools.ColumnInfo();
                ci.ColumnName = r.GetString("ColumnName", "");
                ci.AllowNull = r.GetBoolean("AllowDBNull", false);
                ci.ColumnSize = r.GetInt32("ColumnSize", 0);
                ci.DataTypeFullName = r.GetString("DataType", "");
                ci.Position = ord;
                // Decimal columns take size and decimal places from NumericPrecision and
                // NumericScale instead of ColumnSize; string columns keep ColumnSize; any other
                // type whose lower-cased name is in the geometry list is renamed to geometry.
                switch (ci.DataTypeFullName)
                {
                    case var @case when @case == typeof(decimal).FullName:
                        {
                            ci.ColumnSize = r.GetInt32("NumericPrecision", 0);
                            ci.ColumnDecimalPlaces = r.GetInt32("NumericScale", 0);
                            break;
                        }

                    case var case1 when case1 == typeof(string).FullName:
                        {
                            break;
                        }

                    default:
                        {
                            if (CynoDor.Contracts.Data.DataTypeNames.GeometryTypeFullNames.Contains(ci.DataTypeFullName.ToLower()))
                                ci.DataTypeFullName = "geometry";
                            break;
                        }
                }

                tableInfo.ColumnInfos.Add(ci);
                ord += 1;
            }

            return tableInfo;
        }

        public string GetTableSize(string tableName, string schema = "")
        {
            // USER_SEGMENTS lists only the connected user's segments; bytes are rounded up to
            // whole kilobytes, so 1500 bytes gives 2 KB.
            string sql = $"SELECT CEIL(BYTES / 1024 ) FROM USER_SEGMENTS WHERE  SEGMENT_NAME = {Hq(tableName.ToUpper())}";
            return $"{ExecuteScalar(sql)} KB";
        }

        public List<string> GetPrimaryKeyColumnNames(string tableName, string schema = "")
        {
            // Joins ALL_CONSTRAINTS and ALL_CONS_COLUMNS on constraint name and owner, filtered to
            // primary keys (type P) and ordered by POSITION, so a composite key yields its columns
            // in key order; a table without a primary key gives an empty list.
            var sql = $"SELECT COLS.COLUMN_NAME FROM ALL_CONSTRAINTS CONS, ALL_CONS_COLUMNS COLS WHERE COLS.TABLE_NAME = {Hq(tableName.ToUpper())} AND COLS.OWNER = {Hq(GetSchema(schema).ToUpper())} AND CONS.CONSTRAINT_TYPE = 'P' AND CONS.CONSTRAINT_NAME = COLS.CONSTRAINT_NAME AND CONS.OWNER = COLS.OWNER ORDER BY COLS.TABLE_NAME, COLS.POSITION";
            return GetList(sql);
        }

        /// <summary>
        /// Erstellt eine neue Tabelle anhand des <see cref="DataTable.Columns"/>
        /// </summary>
        /// <param name="table">Tabelle, anhand der die neue Tabelle erzeugt werden soll.</param>
        public void CreateTable(DataTable table)
        {
            // Every DataTable column becomes a definition through ColumnInfoFromColumn; no schema
            // is set, so CreateTable(ITableInfo) resolves it through GetSchema.
            var tabInfo = new DataTools.TableInfo() { TableName = table.TableName };
            foreach (DataColumn c in table.Columns)
                tabInfo.ColumnInfos.Add(ColumnInfoFromColumn(c));

            CreateTable(tabInfo);
        }

        /// <summary>
        /// Erstellt eine neue Tabelle anhand des <see cref="DataTable.Columns"/>. <br/>
        /// Für jedes Element der <paramref name="colList"/> existiert eine Spalte anhand des <see cref="DataTable.Columns"/>.
        /// </summary>
        /// <param name="table">Tabelle, anhand der die neue Tabelle erzeugt werden soll.</param>
        /// <param name="colList">Spaltenliste der neu zu erzeugenden Tabelle.</param>
        public void CreateTable(DataTable table, ref List<string> colList)
        {
            // Only columns named in colList are created, in the DataTable's column order, and each
            // match is removed from colList, so afterwards it holds requested names the table
            // lacks. Example: colList A, B, X against columns A, B, C creates A and B and leaves
            // X.
            var tabInfo = new DataTools.TableInfo() { TableName = table.TableName };
            foreach (DataColumn c in table.Columns)
            {
                // Scanning from the end keeps indexes valid after RemoveAt; with duplicate names
                // only the last occurrence is removed per column.
                int i = colList.Count - 1;
                for (; i >= 0; i += -1)
                {
                    if (colList[i] == c.ColumnName)
                    {
                        tabInfo.ColumnInfos.Add(ColumnInfoFromColumn(c));
                        colList.RemoveAt(i);
                        break;
                    }
                }
            }

            CreateTable(tabInfo);
        }

        public void CreateTable(ITableInfo tabInfo)
        {
            var tabName = tabInfo.TableName;
            // Fragments come from GetColumnCommand with defaults included; an info lacking a name
            // or type contributes an empty fragment.
            string cols = ListExtensions.Join(tabInfo.ColumnInfos.Select(c => GetColumnCommand(c, true)).ToArray(), "");
            string sql = $"CREATE TABLE {GetSchema(tabInfo.TableSchema).ToUpper()}.{tabName.ToUpper()} ({cols})";
            ExecuteNonQuery(sql);
        }

        public void DropTable(string tableName, string schema = "")
        {
            // Does nothing for an empty name or when no base table of that name exists, views
            // included. CASCADE CONSTRAINTS also drops foreign keys referencing the table, PURGE
            // bypasses the recycle bin, and errors are swallowed through ExecuteNonQuery(sql,
            // true).
            if (!tableName.IsEmpty())
            {
                if (TableExistsBase(tableName, schema))
                {
                    string sql = $"DROP TABLE {GetSchema(schema).ToUpper()}.{tableName.ToUpper()} CASCADE CONSTRAINTS PURGE";
                    ExecuteNonQuery(sql, true);
                }
            }
        }

        public void CreateView(IViewInfo viewInfo)
        {
            // Both name and SQL must be set; any existing view of that name is dropped first, so
            // the view is replaced instead of failing on the name.
            if (!viewInfo.ViewName.IsEmpty() && !viewInfo.ViewSql.IsEmpty())
            {
                DropView(viewInfo);
                string query = $"CREATE VIEW {GetSchema(viewInfo.ViewSchema).ToUpper()}.{viewInfo.ViewName.ToUpper()} AS {viewInfo.ViewSql}";
                ExecuteNonQuery(query);
            }
        }

        public void DropView(IViewInfo viewInfo)
        {
            if (!viewInfo.ViewName.IsEmpty())
                DropView(viewInfo.ViewName, viewInfo.ViewSchema);
        }

        public void DropView(string viewName, string schema = "")
        {
            // The schema is resolved before TableExistsView resolves it again, which leaves a
            // non-empty name unchanged; a failing DROP is swallowed.
            if (!viewName.IsEmpty() && TableExistsView(viewName, GetSchema(schema)))
            {
                string query = $"DROP VIEW {GetSchema(schema).ToUpper()}.{viewName.ToUpper()} CASCADE CONSTRAINTS";
                ExecuteNonQuery(query, true);
            }
        }

        public void AddColumn(string tableName, IColumnInfo columnInfo, string schema = "")
        {
            // The fragment from GetColumnCommand includes the identity, NOT NULL and DEFAULT
            // parts.
            string sql = $"ALTER TABLE {GetSchema(schema).ToUpper()}.{tableName.ToUpper()} ADD {GetColumnCommand(columnInfo, true)}";
            ExecuteNonQuery(sql);
        }

        public void DropColumn(string tableName, string columnName, string schema = "")
        {
            string sql = $"ALTER TABLE {GetSchema(schema).ToUpper()}.{tableName.ToUpper()} DROP COLUMN {columnName}";
            ExecuteNonQuery(sql);
        }

        public void AlterColumn(string tableName, IColumnInfo columnInfo, string schema = "")
        {
            string sql = $"ALTER TABLE {GetSchema(schema).ToUpper()}.{tableName.ToUpper()} ALTER COLUMN {GetColumnCommand(columnInfo, true)}";
            ExecuteNonQuery(sql);
        }

        /// <summary>
        /// Asks the session for its current schema; a null result becomes an empty string.
        /// GetSchema calls this under integrated security, costing one query per name resolution.
        /// </summary>
        public string DefaultSchema() => ObjectExtensions.ConvertToString(ExecuteScalar("SELECT SYS_CONTEXT('USERENV', 'CURRENT_SCHEMA') FROM DUAL"), "");

        public string GetSchemaName(string tableName) => GetSchema("");

        /// <summary>
        /// Importiert eine <see cref="DataTable"/> in die <see cref="IDatabase"/> mit dem Namen <paramref name="tableName"/>
        /// </summary>
        /// <param name="dt">Die zu importierende <see cref="DataTable"/> </param>
        /// <returns>ture bei Erfolg, sonst false</returns>
        public bool CreateTableFromDatatableWithContent(DataTable dataTable, string tableName) => CreateTableFromDatatableWithContent(dataTable, tableName, DefaultSchema());

        /// <summary>
        /// Importiert eine <see cref="DataTable"/> in die <see cref="IDatabase"/> mit dem Namen <paramref name="tableName"/>
        /// </summary>
        /// <param name="dt">Die zu importierende <see cref="DataTable"/> </param>
        /// <returns>true bei Erfolg, sonst false</returns>
        public bool CreateTableFromDatatableWithContent(DataTable dataTable, string tableName, string tableSchema)
        {
            // Creates the table through OraTableCreator on this method's connection, then reads
            // the target with its key, imports every source row and writes them with
            // UpdateDataTable. The result only reports whether the creator returned more than
            // zero, not how many rows were written.
            OracleConnection connection = null;
            try
            {
                connection = OpenConnection();

                var cr = new OraTableCreator();
                cr.Connection = connection;
                cr.DestinationTableName = tableName;
                cr.DestinationTableSchema = tableSchema;

                bool created = cr.CreateFromDataTable(dataTable) > 0;

                // Outside a transaction this read and the later update each use their own
                // connection, separate from the creator's.
                var dtTarget = GetDataTable(tableName, GetSelectAllQuery(tableName, tableSchema), true);
                foreach (DataRow row in dataTable.Rows)
                {
                    // Unchanged rows are switched to Added in the caller's own table so the
                    // adapter inserts them instead of skipping them; the passed table's row states
                    // change as a side effect.
                    if (row.RowState == DataRowState.Unchanged)
                        row.SetAdded();
                    dtTarget.ImportRow(row);
                }

                // The schema is passed explicitly so the update addresses the owner the table was
                // created in.
                UpdateDataTable(dtTarget, tableSchema);
                return created;
            }
            finally
            {
                CloseConnection(ref connection);
            }
        }

        /// <summary>
        /// Resolution order: the explicit schema, then the configured schema, then (with OS
        /// authentication) the session's current schema, else the login user name, since an Oracle
        /// user's own schema has that name.
        /// </summary>
        public string GetSchema(string schema)
        {
            // Most metadata and DDL methods pass through here, so this order decides which owner
            // every unqualified name lands in.
            if (schema.IsNotEmpty())
                return schema;
            else if (DbSettings.Schema.IsNotEmpty())
                return DbSettings.Schema;
            else if (DbSettings.IntegratedSecurity)
                return DefaultSchema();
            else
                return DbSettings.UserName;
        }

        /// <summary>
        /// Doubles embedded single quotes and wraps the value in single quotes, so O'Neil becomes
        /// 'O''Neil', a SQL string literal.
        /// </summary>
        public string Hq(string value) => StringExtensions.Quote(value.Replace("'", "''"), "'", "'");

        /// <summary>
        /// Parses with Visual Basic date conversion; input that fails to parse yields the text 0
        /// instead of an exception.
        /// </summary>
        public string HandleDate(string value)
        {
            try
            {
                var d = Conversions.ToDate(value);
                return d.ToString("'yyyy-MM-dd'");
            }
            catch (Exception)
            {
                return "0";
            }
        }

        /// <summary>
        /// Column names pass through unchanged, whereas table names are upper-cased.
        /// </summary>
        public string HandleColumnName(string value) => value;

        public string HandleTableName(string tableName) => HandleTableName("", tableName);

        public string HandleTableName(string schema, string tableName) => HandleNames(GetSchema(schema), tableName);

        /// <summary>
        /// Empty parts are dropped and the rest upper-cased and joined with dots: hr and emp give
        /// HR.EMP, an empty schema and emp give EMP.
        /// </summary>
        public string HandleNames(params string[] values) => values.Where(v => v.IsNotEmpty()).Select(v => v.ToUpper()).ToList().Join(".");

        /// <summary>
        /// Concat joins all arguments with Oracle's || operator, so a, b, c becomes a || b || c;
        /// any other expression is written as its enum name applied to the first argument only, so
        /// at least one argument is required.
        /// </summary>
        public string GetExpression(IGisData.DbExpression expression, params string[] arguments)
        {
            switch (expression)
            {
                case IGisData.DbExpression.Concat:
                    {
                        return arguments.Join(" || ");
                    }

                default:
                    {
                        return $"{expression.ToString()}({arguments[0]})";
                    }
            }
        }

        /// <summary>
        /// Picks the literal form from the column's CLR type, looked up in the default schema with
        /// one metadata query per call; unknown types throw.
        /// </summary>
        public string CreateSqlValue(string tabName, string colName, string val)
        {
            string typeName = GetColumnDataType(tabName, colName, "");
            switch (typeName)
            {
                case var @case when @case == typeof(string).FullName || @case == typeof(char).FullName:
                    {
                        return Hq(val);
                    }

                case var case1 when case1 == typeof(float).FullName || case1 == typeof(decimal).FullName || case1 == typeof(byte).FullName || case1 == typeof(short).FullName || case1 == typeof(int).FullName || case1 == typeof(long).FullName || case1 == typeof(double).FullName || case1 == typeof(float).FullName:
                    {
                        // Non-numeric input falls back to 0. The number is re-rendered as a double
                        // in the current culture and commas turned into dots, so 12,5 under a
                        // comma-decimal culture yields 12.5.
                        if (val.IsNumeric())
                            return Conversions.ToDouble(val).ToString().Replace(",", ".");
                        else
                            return "0";
                    }

                case var case2 when case2 == typeof(bool).FullName:
                    {
                        // Yields True or False as .NET prints booleans.
                        return Conversions.ToBoolean(val).ToString();
                    }

                case var case3 when case3 == typeof(DateTime).FullName:
                    {
                        return HandleDate(val);
                    }

                default:
                    {
                        throw new Exception($"Unbekannter Datentyp {typeName}!");
                    }
            }
        }

        /// <summary>
        /// DataColumn.MaxLength is -1 for non-string columns, and a DBNull default prints as an
        /// empty string, which GetDefaultValue treats as no default.
        /// </summary>
        private IColumnInfo ColumnInfoFromColumn(DataColumn column) => new DataTools.ColumnInfo()
        {
            AllowNull = column.AllowDBNull,
            AutoValue = column.AutoIncrement,
            ColumnName = column.ColumnName,
            ColumnSize = column.MaxLength,
            DataTypeFullName = column.DataType.ToString(),
            DefaultValue = column.DefaultValue.ToString(),
            Position = column.Ordinal
        };

        /// <summary>
        /// Returns an empty string for a null info or an empty name or type, so such columns drop
        /// out of CREATE TABLE. Otherwise it appends name and type, IDENTITY(1, 1) for auto values
        /// when withDefault is true, NOT NULL ENABLE when nulls are disallowed, and the default
        /// clause.
        /// </summary>
        private string GetColumnCommand(IColumnInfo columnInfo, bool withDefault)
        {
            if (columnInfo.IsNull() || string.Compare(columnInfo.ColumnName, "") == 0 || string.Compare(columnInfo.DataTypeFullName, "") == 0)
                return "";

            var sb = new StringBuilder();
            sb.Append($"{columnInfo.ColumnName}");

            // column data type
            sb.Append(GetColumnType(columnInfo.DataTypeFullName, columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces));

            if (columnInfo.AutoValue & withDefault)
                sb.Append(" IDENTITY(1, 1)");

            // allow db null
            if (!columnInfo.AllowNull)
                sb.Append(" NOT NULL ENABLE");

            // default value
            if (withDefault)
                sb.Append(GetDefaultValue(columnInfo));

            return sb.ToString();
        }

        /// <summary>
        /// Delegates type mapping to OraTableCreator.SqlGetType, passing the Unicode flag from the
        /// settings.
        /// </summary>
        private string GetColumnType(string dataTypeFullName, int columnsize, int columnDecimalPlaces) => OraTableCreator.SqlGetType(dataTypeFullName, columnsize, columnsize, columnDecimalPlaces, DbSettings.Unicode, null);

        /// <summary>
        /// String defaults are quoted with Hq and others inserted verbatim: text abc gives DEFAULT
        /// 'abc', an int 5 gives DEFAULT 5. A null info or empty default yields an empty string.
        /// </summary>
        private string GetDefaultValue(IColumnInfo columnInfo)
        {
            switch (true)
            {
                case var @case when @case == columnInfo.IsNotNull() && columnInfo.DefaultValue.IsNotEmpty():
                    {
                        string value;
                        if (string.Compare(columnInfo.DataTypeFullName, typeof(string).FullName) == 0)
                            value = Hq(columnInfo.DefaultValue);
                        else
                            value = columnInfo.DefaultValue;
                        return $" DEFAULT {value}";
                    }

                default:
                    {
                        return "";
                    }
            }
        }
    }
}
