/*
 * Reads, writes and restructures a Microsoft Access database through OLE DB, as an implementation
 * of IDatabase. Every data method gets its connection from OpenConnection and hands it back to
 * CloseConnection. A connection is private to one call unless a transaction or an exclusive
 * connection is held; in that case the shared connection is reused and left open. Two fields carry
 * this shared state. If both are needed, the exclusive connection must be opened before
 * BeginTransaction, and the transaction must end before CloseExclusiveConnection. Table, column,
 * view and index changes are built as Access SQL text and run through ExecuteNonQuery or
 * ExecuteScalar.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.VisualBasic.CompilerServices;
using CynoDor.Contracts.Data;
using CynoDor.Contracts.Gis;
using DataTools;

namespace CynoDor.Data.Access
{
    [ComVisible(false)]
    public class AccDatabase : IDatabase
    {
        /// <summary>
        /// Template for reading a whole table; the table name is wrapped in brackets, so names with
        /// spaces still work.
        /// </summary>
        private const string AcSelect = "SELECT * FROM [{0}]";
        private readonly AccSettings _dbSet;
        private int? _Timeout;

        /// <summary>
        /// Open local transaction, or null. While it is set, OpenConnection returns its connection,
        /// and CloseConnection leaves that connection open so every call joins the transaction.
        /// </summary>
        private OleDbTransaction _transaction;
        /// <summary>
        /// Connection opened with Mode=Share Exclusive, or null. While it is set, OpenConnection
        /// returns it before anything else, and it stays open until CloseExclusiveConnection.
        /// </summary>
        private OleDbConnection _exclusiveConnection;
        /// <summary>
        /// Column definition placed first by CreateTable, so each created table gets an
        /// auto-numbered MAPINFO_ID column.
        /// </summary>
        public const string UG_AUTOCOL = "[MAPINFO_ID] Autoincrement";
        /// <summary>
        /// Closes the column list in CreateTable and makes MAPINFO_ID, added by UG_AUTOCOL, the
        /// primary key.
        /// </summary>
        public const string UG_INDEX = "CONSTRAINT [Index1] PRIMARY KEY ([MAPINFO_ID])";

        public AccDatabase(AccSettings mdbSettings)
        {
            _dbSet = mdbSettings;
        }

        public IDbSettings DbSet
        {
            get
            {
                return _dbSet;
            }
        }

        public int? Timeout
        {
            get
            {
                return _Timeout;
            }
            set
            {
                _Timeout = value;
            }
        }

        /// <summary>
        /// True between BeginTransaction and CommitTransaction or RollbackTransaction.
        /// </summary>
        public bool HasTransaction
        {
            get
            {
                return _transaction.IsNotNull();
            }
        }

        /// <summary>
        /// True between OpenExclusiveConnection and CloseExclusiveConnection.
        /// </summary>
        public bool HasExclusiveConnection
        {
            get
            {
                return _exclusiveConnection.IsNotNull();
            }
        }

        #region "Public Methods: MS Access specific"
        /// <summary>
        /// Only CommandType.Text without parameters is served, by the query overload. Parameters,
        /// stored procedures and TableDirect throw. Any other enum value falls through to null.
        /// </summary>
        public DataTable GetDataTable(string tblName, string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params, bool addKey = true)
        {
            switch (cmdTyp)
            {
                case CommandType.Text:
                    if (@params.IsNull() || @params.Count == 0)
                    {
                        return GetDataTable(tblName, cmdText, addKey);
                    }
                    else
                    {
                        throw new NotImplementedException("GetDataTable mit List(Of IDatabase.DataParameter) not implemented in MS Access.");
                    }

                case CommandType.StoredProcedure:
                    throw new NotSupportedException("StoredProcedure not supported in MS Access.");
                case CommandType.TableDirect:
                    throw new NotImplementedException("GetDataTable mit List(Of IDatabase.DataParameter) not implemented in MS Access.");
            }

            return null;
        }

        public DataTable GetDataTable(string tableName)
        {
            // Passing an empty query makes the overload below read the whole table.
            return GetDataTable(tableName, "");
        }

        /// <summary>
        /// Fills a new DataTable from the query, or from SELECT * on tableName when the query is
        /// empty. The result is named tableName whatever the query selected.
        /// </summary>
        public DataTable GetDataTable(string tableName, string query, bool addKey = true)
        {
            OleDbDataAdapter adp = null;
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                if (query.IsEmpty())
                    query = string.Format(AcSelect, tableName);
                adp = new OleDbDataAdapter(query, con);
                if (addKey == true)
                {
                    // AddWithKey also loads primary key information, so rows can later be located
                    // by key and written back through UpdateDataTable.
                    adp.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                }

                // An OLE DB command on a connection with a pending local transaction must carry
                // that transaction. When no transaction exists this sets null, which is harmless.
                adp.SelectCommand.Transaction = _transaction;
                var dt = new DataTable();
                dt.BeginInit();
                dt.BeginLoadData();
                adp.Fill(dt);
                // The name is set after Fill, so it overrides the default name Fill would
                // otherwise give the table.
                dt.TableName = tableName;
                dt.EndLoadData();
                dt.EndInit();
                return dt;
            }
            catch (Exception ex)
            {
                var detail = ex.Message;
                // A failure that has no query text is rethrown unchanged.
                if (string.IsNullOrEmpty(query)) throw ex;

                // Otherwise the message is wrapped with the query on a new line, and the original
                // stays as the inner exception.
                throw new Exception(detail + Environment.NewLine + query, ex);
            }

            finally
            {
                if (adp.IsNotNull())
                    adp.Dispose();
                // Closes the connection only when it was opened just for this call; a transaction
                // or exclusive connection stays open.
                CloseConnection(ref con);
            }
        }

        /// <summary>
        /// Runs a statement and returns the affected row count from the provider. Errors propagate
        /// to the caller; finally still disposes the command and releases the connection.
        /// </summary>
        public int ExecuteNonQuery(string query)
        {
            IDbCommand cmd = null;
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                cmd = con.CreateCommand();
                cmd.CommandText = query;
                cmd.Transaction = _transaction;
                // Prepare is called before execution. The statement is still plain text, so values
                // must already be quoted, for example through Hq or CreateSqlValue.
                cmd.Prepare();
                return cmd.ExecuteNonQuery();
            }

            finally
            {
                if (cmd.IsNotNull())
                    cmd.Dispose();
                CloseConnection(ref con);
            }
        }

        public int ExecuteNonQuery(string cmdText, CommandType cmdTyp, int? timeout, List<IDatabase.DataParameter> @params)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Only CommandType.Text is served; parameters are ignored and the text goes straight to
        /// ExecuteNonQuery(string). Other enum values return 0.
        /// </summary>
        public int ExecuteNonQuery(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            switch (cmdTyp)
            {
                case CommandType.Text:
                    {
                        return ExecuteNonQuery(cmdText);
                    }

                case CommandType.StoredProcedure:
                    {
                        throw new NotSupportedException("StoredProcedure wird in MS Access nicht unterstützt.");
                    }

                case CommandType.TableDirect:
                    {
                        throw new NotImplementedException("Typ=TableDirect still not implemented.");
                    }
            }

            return default;
        }

        /// <summary>
        /// Returns the first column of the first row as reported by the provider. It joins the open
        /// transaction, if any, like the other commands.
        /// </summary>
        public object ExecuteScalar(string query)
        {
            IDbCommand cmd = null;
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                cmd = con.CreateCommand();
                cmd.CommandText = query;
                cmd.Transaction = _transaction;
                return cmd.ExecuteScalar();
            }

            finally
            {
                if (cmd.IsNotNull())
                    cmd.Dispose();
                CloseConnection(ref con);
            }
        }

        /// <summary>
        /// Same dispatch as the ExecuteNonQuery overload: Text runs with parameters ignored, and
        /// other enum values return null.
        /// </summary>
        public object ExecuteScalar(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            switch (cmdTyp)
            {
                case CommandType.Text:
                    {
                        return ExecuteScalar(cmdText);
                    }

                case CommandType.StoredProcedure:
                    {
                        throw new NotSupportedException("StoredProcedure wird in MS Access nicht unterstützt.");
                    }

                case CommandType.TableDirect:
                    {
                        throw new NotImplementedException("Typ=TableDirect still not implemented.");
                    }
            }

            return default;
        }

        /// <summary>
        /// Loads every table listed by GetTableList into one DataSet, each table named after its
        /// Access table and loaded with key schema. Returns null when the database has no tables.
        /// </summary>
        public DataSet GetDataSet()
        {
            OleDbDataAdapter adp = null;
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                // GetTableList gets the same connection only when a shared one exists; otherwise
                // it opens and closes its own.
                var tables = GetTableList();
                if (tables.Count > 0)
                {
                    var ds = new DataSet();
                    ds.BeginInit();
                    foreach (var name in tables)
                    {
                        var dt = new DataTable();
                        dt.BeginInit();
                        dt.BeginLoadData();
                        dt.TableName = name;
                        var query = string.Format(AcSelect, name);
                        // A fresh adapter is made for each table on the one connection opened
                        // above, so all tables are read over it.
                        adp = new OleDbDataAdapter(query, con);
                        adp.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                        // This enlists the select in the open transaction, if any.
                        adp.SelectCommand.Transaction = _transaction;
                        adp.Fill(dt);
                        // The table is added to the DataSet before its load and init blocks are
                        // ended.
                        ds.Tables.Add(dt);
                        dt.EndLoadData();
                        dt.EndInit();
                    }

                    ds.EndInit();
                    return ds;
                }

                return default;
            }

            finally
            {
                if (adp.IsNotNull())
                    adp.Dispose();
                CloseConnection(ref con);
            }
        }

        /// <summary>
        /// Writes all pending changes of the DataSet and returns true; failures surface as
        /// exceptions. Tables in relations are written parent first, so new parent rows exist
        /// before child rows that refer to them are inserted.
        /// </summary>
        public bool UpdateDataSet(DataSet ds)
        {
            OleDbCommandBuilder cmdb = null;
            OleDbDataAdapter adp = null;
            OleDbConnection con = null;
            try
            {
                // Holding this connection does not change how UpdateDataTable gets its own, unless
                // a transaction or exclusive connection exists.
                con = OpenConnection();
                foreach (DataRelation dr in ds.Relations)
                {
                    UpdateDataTable(dr.ParentTable);
                    UpdateDataTable(dr.ChildTable);
                }

                // GetChanges is null once no row is pending. Because UpdateDataTable calls
                // AcceptChanges, tables already written through a relation carry no pending rows
                // into this second pass.
                if (ds.GetChanges().IsNotNull())
                {
                    foreach (DataTable dt in ds.Tables)
                        UpdateDataTable(dt);
                }

                return true;
            }

            finally
            {
                if (adp.IsNotNull())
                    adp.Dispose();
                if (cmdb.IsNotNull())
                    cmdb.Dispose();
                CloseConnection(ref con);
            }
        }

        /// <summary>
        /// Writes the inserted, changed and deleted rows of one DataTable back to the Access table
        /// of the same name, and returns true; failures surface as exceptions. dt.TableName must
        /// therefore match an existing table.
        /// </summary>
        public bool UpdateDataTable(DataTable dt)
        {
            OleDbCommandBuilder cmdb = null;
            OleDbDataAdapter adp = null;
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();

                // füllt in der nächsten Zeile das adp.SelectCommand
                adp = new OleDbDataAdapter(string.Format(AcSelect, dt.TableName), con);
                // Key schema lets the command builder produce UPDATE and DELETE statements that
                // locate rows by primary key.
                adp.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                adp.SelectCommand.Transaction = _transaction;

                // nachher erst wird der UpdateCommand anhand des SelectCommands gebaut.
                cmdb = new OleDbCommandBuilder(adp);
                // Brackets quote generated column and table names, so names with spaces or
                // reserved words still work in the generated SQL.
                cmdb.QuotePrefix = "[";
                cmdb.QuoteSuffix = "]";
                // Ends any open init block on the table before Update reads its rows.
                dt.EndInit();
                adp.Update(dt);
                // Marks all rows unchanged, so a later call does not write them again.
                dt.AcceptChanges();
                return true;
            }

            finally
            {
                if (adp.IsNotNull())
                    adp.Dispose();
                if (cmdb.IsNotNull())
                    cmdb.Dispose();
                CloseConnection(ref con);
            }
        }

        /// <summary>
        /// Returns the names from the OLE DB Tables schema. The fourth restriction, TABLE_TYPE, is
        /// limited to TABLE, so rows of other table types are left out.
        /// </summary>
        public List<string> GetTableList()
        {
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                var dTable = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new[] { null, null, null, "TABLE" });
                dTable.DefaultView.Sort = "TABLE_NAME";
                return dTable.AsEnumerable().Select(rec => rec.GetString("TABLE_NAME")).ToList();
            }

            finally
            {
                CloseConnection(ref con);
            }
        }

        /// <summary>
        /// The schema argument is ignored. Returns true when IsEqual, called with true, matches
        /// tableName against any TABLE_NAME of type TABLE.
        /// </summary>
        public bool TableExists(string tableName, string schema = "")
        {
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                DataTable dTable = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new[] { null, null, null, "TABLE" });
                dTable.DefaultView.Sort = "TABLE_NAME";
                return dTable.AsEnumerable().Any(rec => tableName.IsEqual(rec.GetString("TABLE_NAME"), true));
            }
            finally
            {
                CloseConnection(ref con);
            }
        }

        public bool ColumnExists(string tableName, string columnName, string schema = "")
        {
            throw new NotImplementedException();
        }


        /// <summary>
        /// Runs SELECT * on the table with CommandBehavior.SchemaOnly, so no rows are fetched. It
        /// returns the reader's schema table, with one row per column and fields such as
        /// ColumnName, DataType, AllowDBNull and ColumnSize. The schema argument is ignored.
        /// </summary>
        public DataTable GetSchemaTable(string tableName, string schema = "")
        {
            IDbCommand cmd = null;
            IDataReader reader = null;
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                cmd = con.CreateCommand();
                cmd.CommandText = string.Format(AcSelect, tableName);
                cmd.Transaction = _transaction;
                reader = cmd.ExecuteReader(CommandBehavior.SchemaOnly);
                var dt = reader.GetSchemaTable();
                // The reader is closed before the connection is released; finally closes it again
                // only if it is still open.
                reader.Close();
                return dt;
            }

            finally
            {
                if (reader.IsNotNull())
                {
                    if (!reader.IsClosed)
                        reader.Close();
                    reader.Dispose();
                }

                if (cmd.IsNotNull())
                    cmd.Dispose();
                CloseConnection(ref con);
            }
        }

        /// <summary>
        /// Iterator: nothing runs until enumeration starts. The connection is opened on the first
        /// MoveNext and released when enumeration ends or the enumerator is disposed. Yields only
        /// the first column of each row and skips DBNull values.
        /// </summary>
        public IEnumerable<object> GetEnumerable(string query)
        {
            IDataReader reader = null;
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                var cmd = new OleDbCommand(query, con);
                // This enlists the reader in the open transaction, if any.
                cmd.Transaction = _transaction;
                reader = cmd.ExecuteReader();
                while (reader.Read())
                {
                    if (!reader.IsDBNull(0))
                        yield return reader[0];
                }
            }

            finally
            {
                if (reader.IsNotNull())
                {
                    if (!reader.IsClosed)
                        reader.Close();
                    reader.Dispose();
                }

                CloseConnection(ref con);
            }
        }

        /// <summary>
        /// Reads the whole result at once and returns the first column of each row as a string,
        /// skipping DBNull values. An empty result gives an empty list.
        /// </summary>
        public List<string> GetList(string query)
        {
            IDataReader reader = null;
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                var cmd = new OleDbCommand(query, con);
                cmd.Transaction = _transaction;
                reader = cmd.ExecuteReader();
                var lst = new List<string>();
                while (reader.Read())
                {
                    if (!reader.IsDBNull(0))
                        lst.Add(reader[0].ToString());
                }

                return lst;
            }

            finally
            {
                if (reader.IsNotNull())
                {
                    if (!reader.IsClosed)
                        reader.Close();
                    reader.Dispose();
                }

                CloseConnection(ref con);
            }
        }

        /// <summary>
        /// Only CommandType.Text is served, with parameters ignored. Other enum values return null.
        /// </summary>
        public List<string> GetList(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            switch (cmdTyp)
            {
                case CommandType.Text:
                    {
                        return GetList(cmdText);
                    }

                case CommandType.StoredProcedure:
                    {
                        throw new NotSupportedException("StoredProcedure wird in MS Access nicht unterstützt.");
                    }

                case CommandType.TableDirect:
                    {
                        throw new NotImplementedException("Typ=TableDirect still not implemented.");
                    }
            }

            return default;
        }

        /// <summary>
        /// Returns the .NET type name of one column, such as System.Int32, read from the DataType
        /// field of the schema table. When no column matches, the filtered view is empty and
        /// indexing row 0 throws.
        /// </summary>
        public string GetColumnDataType(string tabName, string colName, string schema = "")
        {
            var dt = GetSchemaTable(tabName, schema);
            // Single quotes in the name are doubled so they cannot end the filter literal. A null
            // name gives the filter ColumnName = '' and matches nothing.
            dt.DefaultView.RowFilter = string.Format("ColumnName = '{0}'", colName == null ? null : colName.Replace("'", "''"));
            var type = (Type)dt.DefaultView[0]["DataType"];
            return type.FullName;
        }

        /// <summary>
        /// Makes an Access string literal by wrapping the value in single quotes and doubling each
        /// quote inside it: it's becomes 'it''s'.
        /// </summary>
        public string Hq(string value)
        {
            return string.Format("'{0}'", value.Replace("'", "''"));
        }

        /// <summary>
        /// Turns a value readable by Conversions.ToDate into an Access date literal, with month
        /// first, then day and year, as in #7/3/yyyy# for day 3 of month 7. When conversion fails
        /// it returns the text 0 instead of throwing.
        /// </summary>
        public string HandleDate(string value)
        {
            try
            {
                var dt = Conversions.ToDate(value);
                return string.Format("#{0}/{1}/{2}#", dt.Month, dt.Day, dt.Year);
            }
            catch (Exception ex)
            {
                // The VB project-error calls record and then clear the caught exception, so the
                // failure leaves no error state behind.
                ProjectData.SetProjectError(ex);
                var exc = ex;
                var result = "0";
                ProjectData.ClearProjectError();
                return result;
            }
        }

        /// <summary>
        /// Names are returned unchanged; callers that need bracket quoting must add it themselves.
        /// </summary>
        public string HandleColumnName(string value)
        {
            return value;
        }

        public string HandleTableName(string tableName)
        {
            return tableName;
        }

        /// <summary>
        /// The schema is dropped because the name alone is returned.
        /// </summary>
        public string HandleTableName(string schema, string tableName)
        {
            return tableName;
        }

        public string GetExpression(IGisData.DbExpression expression, params string[] arguments)
        {
            throw new NotImplementedException("GetExpression not implemented.");
        }

        /// <summary>
        /// Renders val as an SQL literal suited to the column's type, as found through
        /// GetColumnDataType, which reads the schema table on each call.
        /// </summary>
        public string CreateSqlValue(string tabName, string colName, string val)
        {
            // Hier ist wichtig, da der Wert als Text in der Datenbank gespeichert wird.
            var colType = GetColumnDataType(tabName, colName);
            // A null type name becomes an empty string, which matches no case and reaches the
            // default throw.
            switch (colType ?? "")
            {
                case var @case when @case == typeof(string).FullName:
                case var case1 when case1 == typeof(char).FullName:
                    {
                        // Text and char columns get a quoted literal through Hq.
                        return Hq(val);
                    }

                case var case2 when case2 == typeof(float).FullName:
                case var case3 when case3 == typeof(decimal).FullName:
                case var case4 when case4 == typeof(byte).FullName:
                case var case5 when case5 == typeof(short).FullName:
                case var case6 when case6 == typeof(int).FullName:
                case var case7 when case7 == typeof(long).FullName:
                case var case8 when case8 == typeof(double).FullName:
                case var case9 when case9 == typeof(float).FullName:
                    {
                        // Numeric text is parsed with the current culture and printed with a dot.
                        // For example, where 2.5 is written as 2,5, ToString gives 2,5 and Replace
                        // turns it into 2.5. Text that is not numeric becomes 0.
                        if (val.IsNumeric())
                        {
                            var d = Conversions.ToDouble(val);
                            return d.ToString().Replace(",", ".");
                        }

                        return "0";
                    }

                case var case10 when case10 == typeof(bool).FullName:
                    {
                        var b = Conversions.ToBoolean(val);
                        // bool.ToString yields True or False.
                        return b.ToString();
                    }

                case var case11 when case11 == typeof(DateTime).FullName:
                    {
                        return HandleDate(val);
                    }

                default:
                    {
                        // Any other column type, such as binary or GUID, throws with the type name
                        // in the message.
                        throw new Exception(string.Format("Unbekannter Datentyp {0}!", colType));
                    }

            }
        }

        #endregion

        #region Public Methods -------------------------------------------------------------------
        /// <summary>
        /// Opens one connection with Mode=Share Exclusive, which every later call reuses until
        /// CloseExclusiveConnection. It throws when a transaction or an exclusive connection
        /// already exists, so the exclusive connection must come before BeginTransaction.
        /// </summary>
        public void OpenExclusiveConnection()
        {
            if (_transaction.IsNotNull())
                throw new Exception("Die Datenbank ist bereits für eine Transaktion geöffnet!");
            if (_exclusiveConnection.IsNotNull())
                throw new Exception("Die Datenbank ist bereits exklusiv geöffnet!");
            _exclusiveConnection = OpenConnection(true);
        }

        private OleDbConnection OpenConnection()
        {
            return OpenConnection(false);
        }

        /// <summary>
        /// Chooses the connection in this order: the exclusive connection, then the transaction's
        /// connection, then a new one. Only a new connection belongs to the caller, and the caller
        /// must give it back through CloseConnection.
        /// </summary>
        private OleDbConnection OpenConnection(bool exclusive)
        {
            if (_exclusiveConnection.IsNotNull())
            {
                return _exclusiveConnection;
            }

            if (_transaction.IsNull())
            {
                // Built from the settings: Provider from Engine and Data Source from Database. The
                // Jet password entry is added only when a password is set, and Mode=Share
                // Exclusive only when exclusive is true.
                var myStr = $"Provider={_dbSet.Engine};Data Source={_dbSet.Database};{(_dbSet.Password.IsNotEmpty() ? $"Jet OLEDB:Database Password={_dbSet.Password};" : "")}{(exclusive == false ? "" : "Mode=Share Exclusive;")}";
                var con = new OleDbConnection(myStr);
                con.Open();
                return con;
            }
            else
            {
                return _transaction.Connection;
            }
        }

        /// <summary>
        /// Throws while a transaction is open, because that transaction runs on this connection.
        /// Calling it with no exclusive connection does nothing.
        /// </summary>
        public void CloseExclusiveConnection()
        {
            if (_transaction.IsNotNull())
                throw new Exception("Der Datenbankverbindung ist noch eine offene Transaktion zugeordnet");
            if (_exclusiveConnection.IsNotNull())
            {
                if (_exclusiveConnection.State == ConnectionState.Open)
                    _exclusiveConnection.Close();
                // Once cleared, later calls open their own connections again.
                _exclusiveConnection = null;
            }
        }

        /// <summary>
        /// Closes the connection and nulls the caller's variable only when no transaction or
        /// exclusive connection exists. Otherwise con is the shared connection and must stay open
        /// for later calls.
        /// </summary>
        private void CloseConnection(ref OleDbConnection con)
        {
            if (_transaction == null && _exclusiveConnection == null && con != null)
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
                con = null;
            }
        }

        /// <summary>
        /// Succeeds silently when the connection can be opened; a failure surfaces as the exception
        /// from Open.
        /// </summary>
        public void ConnectionTest()
        {
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
            }
            finally
            {
                if (con.IsNotNull())
                    CloseConnection(ref con);
            }
        }

        /// <summary>
        /// Only one transaction at a time is allowed. The transaction starts on the exclusive
        /// connection if one is open, or else on a new connection. That connection then serves
        /// every call until commit or rollback.
        /// </summary>
        public void BeginTransaction()
        {
            if (HasTransaction)
            {
                throw new NotSupportedException("Das DataBase-Objekt besitzt bereits eine Transaktion!");
            }

            var conn = OpenConnection();

            _transaction = conn.BeginTransaction();
        }

        /// <summary>
        /// After Commit the connection is closed unless it is the exclusive connection, which
        /// stays open until CloseExclusiveConnection. Calling this with no transaction does nothing.
        /// </summary>
        public void CommitTransaction()
        {
            if ((_transaction is not null))
            {
                var conn = _transaction.Connection;
                _transaction.Commit();
                if (conn is not null && conn != _exclusiveConnection && conn.State == ConnectionState.Open)
                    conn.Close();
                _transaction = null;
            }
        }

        /// <summary>
        /// Undoes the transaction's changes and, like CommitTransaction, closes its connection
        /// unless it is the exclusive one. Clearing the field makes later calls open their own
        /// connections again.
        /// </summary>
        public void RollbackTransaction()
        {
            if ((_transaction is not null))
            {
                var conn = _transaction.Connection;
                _transaction.Rollback();
                if (conn is not null && conn != _exclusiveConnection && conn.State == ConnectionState.Open)
                    conn.Close();
                _transaction = null;
            }
        }

        #endregion

        #region Tabellen anlegen/löschen

        /// <summary>
        /// Appends one column built by GetColumnCommand; the schema argument is ignored.
        /// </summary>
        public void AddColumn(string tableName, IColumnInfo columnInfo, string schema = "")
        {
            var mySql = string.Format("ALTER TABLE [{0}] ADD COLUMN {1}", tableName, GetColumnCommand(columnInfo));
            ExecuteNonQuery(mySql);
        }

        /// <summary>
        /// Redefines the column with the same type mapping and DEFAULT clause as AddColumn.
        /// </summary>
        public void AlterColumn(string tableName, IColumnInfo columnInfo, string schema = "")
        {
            var mySql = string.Format("ALTER TABLE [{0}] ALTER COLUMN {1}", tableName, GetColumnCommand(columnInfo));
            ExecuteNonQuery(mySql);
        }

        public void CreateDataBase(string dataBaseName)
        {
            throw new NotImplementedException("CreateDataBase");
        }

        public void CreateIndex(IIndexInfo idxInfo)
        {
            throw new NotImplementedException("CreateIndex");
        }

        public void CreateRelationShip(IRelationShipInfo relInfo)
        {
            throw new NotImplementedException("CreateRelationShip");
        }

        /// <summary>
        /// Builds CREATE TABLE [name] ([MAPINFO_ID] Autoincrement, col, col, CONSTRAINT [Index1]
        /// PRIMARY KEY ([MAPINFO_ID])); and runs it. Every column is followed by a comma and a
        /// space, so the constraint ends the list.
        /// </summary>
        public void CreateTable(ITableInfo tabInfo)
        {
            var strFields = new StringBuilder();
            strFields.AppendFormat("CREATE TABLE [{0}] (", tabInfo.TableName);
            strFields.AppendFormat("{0}, ", UG_AUTOCOL);
            foreach (IColumnInfo col in tabInfo.ColumnInfos)
            {
                // Geometry columns are skipped. The type name is lowercased before the lookup in
                // DataTypeNames.GeometryTypeFullNames.
                if (DataTypeNames.GeometryTypeFullNames.Contains(col.DataTypeFullName.ToLower()) == false)
                {
                    strFields.Append(GetColumnCommand(col));
                    strFields.Append(", ");
                }
            }

            strFields.AppendFormat("{0});", UG_INDEX);
            var mySql = strFields.ToString();
            ExecuteNonQuery(mySql);
        }

        public void CreateTrigger(ITriggerInfo trigInfo)
        {
            throw new NotSupportedException("CreateTrigger is not Supported by Access!");
        }

        public void CreateView(IViewInfo viewInfo)
        {
            // ViewSql is inserted verbatim as the view body.
            var mySql = string.Format("CREATE View [{0}] AS {1}", viewInfo.ViewName, viewInfo.ViewSql);
            ExecuteNonQuery(mySql);
        }

        public bool DataBaseExists(string dataBaseName)
        {
            throw new NotSupportedException("DataBaseExists is not Supported by Access!");
        }

        public void DropIndex(IIndexInfo idxInfo)
        {
            // Does nothing when the info is missing, has no columns, or lacks an index or table
            // name.
            if (idxInfo.IsNull() || idxInfo.ColumnInfos.Count == 0 || string.IsNullOrEmpty(idxInfo.IndexName) || string.IsNullOrEmpty(idxInfo.TableName))
                return;
            // Placeholder 1, the index name, comes first: index IX on table T becomes DROP INDEX
            // IX on T.
            var mySql = string.Format("DROP INDEX {1} on {0}", idxInfo.TableName, idxInfo.IndexName);
            ExecuteScalar(mySql);
        }

        public void DropRelationShip(IRelationShipInfo relInfo)
        {
            throw new NotImplementedException("DropRelationShip");
        }

        public void DropRelationShip(List<IRelationShipInfo> relInfos)
        {
            throw new NotImplementedException("DropRelationShip");
        }

        public void DropTrigger(ITriggerInfo trigInfo)
        {
            throw new NotImplementedException("DropTrigger");
        }

        public void DropView(IViewInfo viewInfo)
        {
            throw new NotImplementedException("DropView");
        }

        public void DropTable(string tableName, string schema = "")
        {
            throw new NotImplementedException("DropTable ist für Access nicht implementiert!");
        }

        public List<string> GetPrimaryKeyColumnNames(string tableName, string schema = "")
        {
            throw new NotImplementedException("GetPrimaryKeyColumnNames");
        }

        public List<string> GetPrimaryKeyColumnNames(IIndexInfo idxInfo)
        {
            throw new NotImplementedException("GetPrimaryKeyColumnNames");
        }

        /// <summary>
        /// Builds a TableInfo from GetSchemaTable rows. Positions count from 0 in schema order. The
        /// schema argument is passed on but not used there.
        /// </summary>
        public ITableInfo GetTableInfo(string tableName, string schema = "")
        {
            var query = GetSchemaTable(tableName, schema);
            if (query.IsNull())
                return null;
            var tabInfo = new TableInfo()
            {
                TableName = tableName
            };
            int position = 0;
            foreach (DataRow dr in query.Rows)
            {
                var colInfo = new ColumnInfo()
                {
                    ColumnName = dr.GetString("ColumnName"),
                    AllowNull = dr.GetBoolean("AllowDBNull"),
                    ColumnSize = dr.GetInt32("ColumnSize"),
                    DataTypeFullName = dr.GetString("DataType"),
                    Position = position
                };
                // For decimal columns the size becomes NumericPrecision and the decimal places
                // become NumericScale. This is what GetColumnCommand needs to emit decimal (p, s).
                if (colInfo.DataTypeFullName == typeof(decimal).FullName)
                {
                    colInfo.ColumnSize = dr.GetInt32("NumericPrecision");
                    colInfo.ColumnDecimalPlaces = dr.GetInt32("NumericScale");
                }

                tabInfo.ColumnInfos.Add(colInfo);
                position += 1;
            }

            return tabInfo;
        }

        public bool IndexExists(IIndexInfo idxInfo)
        {
            // Missing info, a missing table name, or the GSysVersion table count as existing;
            // every other case throws.
            if (idxInfo.IsNull() || idxInfo.TableName.IsNull() || idxInfo.TableName == "GSysVersion")
            {
                // ist unwichtig.
                return true;
            }
            else
            {
                throw new NotImplementedException("IndexExists");
            }
        }

        public bool RelationShipExists(IRelationShipInfo relInfo)
        {
            throw new NotImplementedException("RelationShipExists");
        }

        /// <summary>
        /// Brackets around both names allow spaces in table and column names.
        /// </summary>
        public void DropColumn(string tableName, string columnName, string schema = "")
        {
            var mySql = string.Format("ALTER TABLE [{0}] DROP COLUMN [{1}]", tableName, columnName);
            ExecuteNonQuery(mySql);
        }

        /// <summary>
        /// Turns a column description into an Access column definition. Missing info, name or type
        /// gives an empty string. A type with no mapping throws NotSupportedException.
        /// </summary>
        private string GetColumnCommand(IColumnInfo columnInfo)
        {
            if (columnInfo.IsNull() || string.IsNullOrEmpty(columnInfo.ColumnName) || string.IsNullOrEmpty(columnInfo.DataTypeFullName))
                return "";
            var result = new StringBuilder();
            result.AppendFormat("[{0}]", columnInfo.ColumnName);
            switch (columnInfo.DataTypeFullName ?? "")
            {
                case var case1 when case1 == typeof(string).FullName:
                    {
                        // Strings up to 255 characters become compressed TEXT of that size; longer
                        // ones become MEMO. A size of 50 on column Name gives [Name]TEXT(50) WITH
                        // COMPRESSION.
                        if (columnInfo.ColumnSize <= 255)
                            result.AppendFormat("TEXT({0}) WITH COMPRESSION", columnInfo.ColumnSize);
                        else
                            result.Append("MEMO");
                        break;
                    }

                case var case2 when case2 == typeof(DateTime).FullName:
                    {
                        result.Append("datetime");
                        break;
                    }

                case var case3 when case3 == typeof(double).FullName:
                    {
                        result.Append("DOUBLE");
                        break;
                    }

                case var case4 when case4 == typeof(decimal).FullName:
                    {
                        result.AppendFormat("decimal ({0}, {1})", columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces);
                        break;
                    }

                case var case5 when case5 == typeof(bool).FullName:
                    {
                        result.Append("BIT");
                        break;
                    }

                case var case6 when case6 == typeof(byte).FullName:
                    {
                        result.Append("BYTE");
                        break;
                    }

                case var case7 when case7 == typeof(short).FullName:
                    {
                        result.Append("smallint");
                        break;
                    }

                // int and long both map to LONG.
                case var case8 when case8 == typeof(int).FullName:
                case var case9 when case9 == typeof(long).FullName:
                    {
                        result.Append("LONG");
                        break;
                    }

                case var case12 when case12 == typeof(float).FullName:
                    {
                        result.Append("SINGLE");
                        break;
                    }

                default:
                    {
                        throw new NotSupportedException("CreateTable DataType: " + columnInfo.DataTypeFullName);
                    }
            }

            // Every mapped type except string and DateTime gets a DEFAULT. With no DefaultValue it
            // is 0, so an int column Id gives [Id]LONG DEFAULT 0. A given DefaultValue is inserted
            // as text without quoting.
            if (columnInfo.DataTypeFullName != typeof(string).FullName && columnInfo.DataTypeFullName != typeof(DateTime).FullName)
            {
                if (columnInfo.DefaultValue is null)
                    result.Append(" DEFAULT 0");
                else
                    result.AppendFormat(" DEFAULT {0}", columnInfo.DefaultValue);
            }

            return result.ToString();
        }

        public void CreateStoredProcedure(IStoredProcedureInfo procInfo)
        {
            throw new NotSupportedException("StoredProcedures not supported in MS Access.");
        }

        public void DropStoredProcedure(IStoredProcedureInfo procInfo)
        {
            throw new NotSupportedException("StoredProcedures not supported in MS Access.");
        }

        public void CreateFunction(IFunctionInfo info)
        {
            throw new NotSupportedException("Functions not supported in MS Access.");
        }

        public void DropFunction(IFunctionInfo info)
        {
            throw new NotSupportedException("Functions not supported in MS Access.");
        }

        public void CreateTable(DataTable table)
        {
            throw new NotImplementedException();
        }

        public void CreateTable(DataTable table, ref List<string> colList)
        {
            throw new NotImplementedException();
        }
        #endregion

        #region IDatabase Members
        public string GetTableTypeDescription(string tableName, string schema = "")
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The schema argument is ignored. The Select is deferred, but it reads the DataTable
        /// already filled by GetOleDbSchemaTable, so enumerating after the connection is released
        /// still works. Each AccTable carries only the table name.
        /// </summary>
        public IEnumerable<ITable> GetTables(string schema = "")
        {
            OleDbConnection con = null;
            try
            {
                con = OpenConnection();
                var dTable = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new[] { null, null, null, "TABLE" });
                dTable.DefaultView.Sort = "TABLE_NAME";
                return dTable.AsEnumerable().Select(rec => new AccTable()
                {
                    Name = rec.GetString("TABLE_NAME")
                });
            }

            finally
            {
                CloseConnection(ref con);
            }
        }

        public string GetSchemaName(string tableName)
        {
            throw new NotImplementedException();
        }

        public string DefaultSchema()
        {
            throw new NotImplementedException();
        }

        public IEnumerable<IColumn> GetColumns(string tableName, string schema = "")
        {
            throw new NotImplementedException();
        }

        public List<string> GetColumnList(string tableName, string schema = "")
        {
            throw new NotImplementedException();
        }

        public string GetTableSize(string tableName, string schema = "")
        {
            throw new NotImplementedException();
        }
        #endregion
    }
}
