/*
 * Implements IDatabase for PostgreSQL with PostGIS on top of Npgsql: it loads tables into
 * DataTables, writes DataTable changes back, reads catalog metadata, and issues DDL for tables,
 * columns, indexes, constraints, views, triggers and functions. Most work goes through one lazily
 * created NpgsqlConnection held in Connection; methods call OpenConnection first and
 * CloseConnection in a finally block, and CloseConnection closes and discards the connection
 * unless BeginTransaction has stored a transaction, in which case it stays open across calls.
 * Identifiers are built with HandleNames, and most string values embedded in catalog queries pass
 * through EscapeLiteral. Geometry columns are read as WKT through ST_AsText and written back
 * through ST_GeomFromText, with GetPgColumns and GetParameterInfo deciding which columns count as
 * geometry. DataBaseExists and CreateDataBase use their own connection to the postgres maintenance
 * database instead of the shared one.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using DataTools;
using CynoDor.Contracts.Data;
using CynoDor.Contracts.Gis;
using Npgsql;
using NpgsqlTypes;

// Alle Zusätze auf Basis Npgsql
// https://github.com/npgsql/Npgsql

namespace CynoDor.Data.PostgreSQL
{
    public class PgDatabase : IDatabase, IDisposable
    {
        public const String TypeString = "PostGIS";
        /// <summary>
        /// Built once from DbSettings on first use by ConnectionString() and reused by every later
        /// connection of this instance.
        /// </summary>
        private String _connectionString;
        /// <summary>
        /// Non-null between BeginTransaction and commit or rollback; while set, CloseConnection
        /// keeps the shared connection open so all commands run on the connection that owns the
        /// transaction.
        /// </summary>
        private NpgsqlTransaction _transaction;
        /// <summary>
        /// Cache of reader schema tables keyed by the quoted schema-qualified table name, created
        /// on first use by GetSchemaTable; entries are only added, never removed, in this class.
        /// </summary>
        private Dictionary<String, DataTable> _schemaTables;

        /// <summary>
        /// Selects the clause form GetColumnCommand builds: a full column definition for ADD COLUMN
        /// or CREATE TABLE, or the TYPE form used after ALTER COLUMN.
        /// </summary>
        private enum CommandAction
        {
            Add,
            Alter
        }

        public static String DefaultSchemaName
        {
            get { return "public"; }
        }

        /// <summary>
        /// Describes one DataTable column as a command parameter: its generated parameter name, its
        /// Npgsql type and the source column it is bound to.
        /// </summary>
        private class ParameterInfo
        {
            public string ColumnName { get; set; }
            public string ParameterName { get; set; }
            public int Size { get; set; }
            /// <summary>
            /// Geometry parameters are not bound as values; UpdateDataTableGeom replaces their
            /// names in the SQL text with an ST_GeomFromText call per row.
            /// </summary>
            public bool IsGeom
            {
                get { return ParameterType == NpgsqlDbType.Geometry; }
            }
            public NpgsqlDbType ParameterType { get; set; }
        }

        /// <summary>
        /// The same settings object is kept twice: privately as PgSettings for connection building
        /// and publicly as IDbSettings for the interface.
        /// </summary>
        public PgDatabase(PgSettings dbSettings)
        {
            DbSettings = dbSettings;
            DbSet = dbSettings;
        }

        /// <summary>
        /// Lazily builds and caches the connection string, so changes made to the settings after
        /// the first call have no effect on this instance.
        /// </summary>
        private String ConnectionString()
        {
            return (_connectionString ?? (_connectionString = GetConnectionString(DbSettings)));
        }

        /// <summary>
        /// Command timeout in seconds used by ExecuteScalar and ExecuteNonQuery when the caller
        /// passes none; null leaves the Npgsql default in place.
        /// </summary>
        public Int32? Timeout { get; set; }

        private PgSettings DbSettings { get; }

        public IDbSettings DbSet { get; }

        /// <summary>
        /// Same server, port and credentials as DbSettings but pointed at the postgres database, so
        /// that databases can be checked or created without connecting to the target database.
        /// </summary>
        private PgSettings DbSettingsMaster
        {
            get { return new PgSettings(DbSettings.Server, DbSettings.Port, DbSettings.UserName, DbSettings.Password, "postgres", ""); }
        }

        /// <summary>
        /// True while a transaction started by BeginTransaction has not yet been committed or
        /// rolled back.
        /// </summary>
        public bool HasTransaction
        {
            get
            {
                return (_transaction.IsNotNull());
            }
        }

        /// <summary>
        /// Opens a separate connection to the postgres database and counts pg_database rows whose
        /// name matches case-insensitively; the connection is closed in finally whether the query
        /// succeeds or throws.
        /// </summary>
        public bool DataBaseExists(String databaseName)
        {
            NpgsqlConnection cMaster = GetMasterConnection();
            try
            {
                if (cMaster.State != ConnectionState.Open)
                {
                    cMaster.Open();
                }
                // Both sides are upper-cased, so "MyDb" and "MYDB" count as the same database; the
                // name is escaped for the single-quoted literal.
                using (var cmd = new NpgsqlCommand(String.Format("SELECT count(*) FROM pg_catalog.pg_database WHERE upper(datname) = '{0}';", EscapeLiteral(databaseName.ToUpper())), cMaster))
                {
                    var val = cmd.ExecuteScalar().ConvertTo<Int64>();
                    return (val != 0);
                }
            }
            finally
            {
                if (cMaster != null)
                {
                    cMaster.Close();
                }
            }
        }

        public DataSet GetDataSet()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Builds a SELECT over all columns of the schema-qualified table. With convertGeom,
        /// columns are listed explicitly and each geometry column is wrapped in ST_AsText and
        /// aliased back to its own name, so the result holds WKT text under the original column
        /// name.
        /// </summary>
        public string GetSelectAllQuery(string tableName, string schema, bool convertGeom = false)
        {
            string sel = "*";
            // Example: for a table with columns id and geom in schema public, the list becomes
            // "id",ST_AsText("geom") "geom", giving select "id",ST_AsText("geom") "geom" from
            // "public"."t" when HandleNames wraps parts in double quotes.
            if (convertGeom)
            {
                sel = GetPgColumns(tableName, schema).Select(c =>
                                                            !c.IsGeom ? HandleColumnName(c.Name) :
                                                            string.Format("{0} {1}", GetExpression(IGisData.DbExpression.GeomText, HandleColumnName(c.Name)), HandleColumnName(c.Name))).ToList()
                                                             .Join(",");
            }
            return string.Format("select {0} from {1}", sel, HandleTableName(schema, tableName));
        }

        /// <summary>
        /// Passes an empty query, which makes the main overload fall back to a select of all
        /// columns in the default schema.
        /// </summary>
        [Obsolete("Nicht benutzen -> ohne Schema")]
        public DataTable GetDataTable(string tableName)
        {
            return GetDataTable(tableName, "", true);
        }
        /// <summary>
        /// Runs query as plain text with no parameters; an empty query selects the whole table from
        /// the default schema.
        /// </summary>
        public DataTable GetDataTable(String tableName, String query, Boolean addKey = true)
        {
            return GetDataTable(tableName, query, CommandType.Text, null, addKey);
        }
        /// <summary>
        /// Fills a new DataTable named tableName from the command, enlisted in the current
        /// transaction if one exists, and closes the connection afterwards unless a transaction
        /// keeps it open.
        /// </summary>
        public DataTable GetDataTable(String tableName, string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params, Boolean addKey = true)
        {
            OpenConnection();
            try
            {
                using (var cmd = new NpgsqlCommand(cmdText, Connection))
                {
                    cmd.CommandType = cmdTyp;
                    cmd.Transaction = _transaction;
                    // The command is constructed with cmdText and then reassigned here, so an
                    // empty cmdText is replaced by a generated select of all columns in the
                    // default schema.
                    cmd.CommandText = cmdText.IsNotEmpty() ? cmdText : GetSelectAllQuery(tableName, GetSchema(""));
                    if (@params.IsNotNull())
                    {
                        // Only name and value are taken over from each DataParameter, so Npgsql
                        // infers the database type from the value.
                        cmd.Parameters.AddRange(@params.Select(param => new NpgsqlParameter(param.Name, param.Value)).ToArray());
                    }
                    var da = new NpgsqlDataAdapter(cmd);
                    // AddWithKey makes the adapter fill in key metadata, so the resulting table
                    // has PrimaryKey set; UpdateDataTable and GetAdapter derive their WHERE
                    // clauses from that key.
                    if (addKey)
                    {
                        da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    }
                    da.SelectCommand.Transaction = _transaction;
                    // Makes the adapter fill columns with standard .NET types rather than Npgsql
                    // provider-specific types.
                    da.ReturnProviderSpecificTypes = false;
                    var dt = new DataTable();
                    dt.BeginInit();
                    dt.BeginLoadData();
                    da.Fill(dt);
                    dt.TableName = tableName;
                    dt.EndLoadData();
                    dt.EndInit();
                    return (dt);
                }
            }
            finally
            {
                CloseConnection();
            }
        }

        /// <summary>
        /// Reads the table with geometry columns converted to WKT text, the form
        /// UpdateDataTableGeom expects when writing rows back.
        /// </summary>
        public DataTable GetDataTableGeom(string tableName, string schema)
        {
            return GetDataTable(tableName, GetSelectAllQuery(tableName, GetSchema(schema), true));
        }

        public bool UpdateDataTable(DataTable dt)
        {
            return UpdateDataTable(dt, GetSchema(""));
        }
        /// <summary>
        /// Writes all pending row changes of dt to the table named dt.TableName in schema through
        /// an adapter whose commands GetAdapter builds from dt's columns and primary key, then
        /// marks all rows unchanged.
        /// </summary>
        public bool UpdateDataTable(DataTable dt, string schema)
        {
            // Column metadata is loaded before OpenConnection because GetColumns opens and closes
            // the shared connection itself; ToList forces that enumeration to finish here.
            var pgColumns = GetColumns(dt.TableName, schema).ToList();
            OpenConnection();
            try
            {
                // The adapter's insert, update and delete commands bind parameters by source
                // column name, so dt's column names must match the table's column names.
                using (var adapter = GetAdapter(schema, dt, pgColumns))
                {
                    adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    adapter.SelectCommand.Transaction = _transaction;
                    // The command builder is attached to the adapter so that commands GetAdapter
                    // did not create, which happens when dt has no primary key, can be generated.
                    using (var cb = new NpgsqlCommandBuilder(adapter))
                    {
                        dt.EndInit();
                        adapter.Update(dt);
                        dt.AcceptChanges();
                        return (true);
                    }
                }
            }
            finally
            {
                CloseConnection();
            }
        }
        public bool UpdateDataTableGeom(DataTable dt)
        {
            return UpdateDataTableGeom(dt, GetSchema(""));
        }
        /// <summary>
        /// Writes changes of a DataTable whose geometry columns hold WKT text, for example one
        /// filled by GetDataTableGeom. It runs deletes first, then inserts, then updates, one
        /// statement per row; the return value reflects only whether the last executed statement
        /// affected a row, and is false when no row had changes.
        /// </summary>
        public bool UpdateDataTableGeom(DataTable dt, string schema)
        {
            var res = false;
            var pgColumns = GetColumns(dt.TableName, schema).ToList();
            var tableName = HandleTableName(schema, dt.TableName);
            var cols = dt.Columns.Cast<DataColumn>().Select(c => c).ToList();
            // Key columns come from dt.PrimaryKey, so a table loaded without key information
            // yields an empty WHERE clause for delete and update.
            var keyDataColumns = cols.Where(c => dt.PrimaryKey.Select(pk => pk.ColumnName).ToList().Contains(c.ColumnName)).ToList();
            var dataColumns = cols.Where(c => !keyDataColumns.Select(pk => pk.ColumnName).Contains(c.ColumnName)).ToList();

            // Insert uses every column; update sets only non-key columns; key parameters appear in
            // the WHERE clause. Each call generates fresh parameter names, so the three lists
            // never share a name.
            var insertParamsInfo = GetParameterInfo(cols, pgColumns);
            var updtParamsInfo = GetParameterInfo(dataColumns, pgColumns);
            var keyInfos = GetParameterInfo(keyDataColumns, pgColumns);

            // Example: with key columns id and part, this becomes "id" = @p… AND "part" = @p…,
            // each @p followed by a generated 32-character hex name.
            var whereClause = keyInfos.Select(i => string.Format("{0} = {1}", HandleColumnName(i.ColumnName), i.ParameterName)).ToList().Join(" AND ");
            var deleteStr = string.Format("DELETE FROM {0} WHERE {1} ", tableName, whereClause);

            var insertParams = insertParamsInfo.Select(pi => pi.ParameterName).ToList().Join(", ");
            var insertCols = insertParamsInfo.Select(pi => HandleColumnName(pi.ColumnName)).ToList().Join(", ");
            var insertStr = string.Format("INSERT INTO {0} ( {1}) VALUES ({2})", tableName, insertCols, insertParams);

            // A column named rowid, compared through IsEqual, is left out of the SET list so it is
            // never overwritten by an update.
            var settClauseParams = updtParamsInfo.Where(pi => !pi.ColumnName.IsEqual("rowid")).Select(pi => string.Format("{0} = {1}", HandleColumnName(pi.ColumnName), pi.ParameterName));
            var updateStr = string.Format("UPDATE {0} SET {1} WHERE {2}", tableName, settClauseParams.ToList().Join(", "), whereClause);

            try
            {
                OpenConnection();
                // The view lists only deleted rows; their values exist only in the Original
                // version, which is why the key values are read with DataRowVersion.Original
                // below.
                foreach (DataRowView rowv in new DataView(dt, "", "", DataViewRowState.Deleted))
                {
                    using (var cmd = new NpgsqlCommand(deleteStr, Connection))
                    {
                        foreach (var kInfo in keyInfos)
                        {
                            cmd.Parameters.Add(kInfo.ParameterName, kInfo.ParameterType, kInfo.Size, kInfo.ColumnName);
                        }

                        foreach (NpgsqlParameter prm in cmd.Parameters)
                        {
                            // Each parameter was added with its column name as SourceColumn, which
                            // is used here to look the value up in the row.
                            prm.Value = rowv.Row[prm.SourceColumn, DataRowVersion.Original];
                        }
                        res = (cmd.ExecuteNonQuery() > 0);
                    }
                }

                // Inserts are issued per row because the SQL text changes per row once geometry
                // values are inlined.
                foreach (DataRowView rowv in new DataView(dt, "", "", DataViewRowState.Added))
                {
                    var statement = insertStr;
                    // Bei Geom spez. ParameterName ersetzen 
                    foreach (var iInfo in insertParamsInfo.Where(pi => pi.IsGeom))
                    {
                        // The WKT text is embedded as a literal inside ST_GeomFromText, so single
                        // quotes are doubled first; a DBNull geometry becomes the keyword NULL.
                        // Replace swaps the unique generated parameter name, so no other part of
                        // the statement is hit.
                        statement = statement.Replace(iInfo.ParameterName, rowv.Row.IsNull(iInfo.ColumnName) ? "NULL" : GetExpression(IGisData.DbExpression.AsText, EscapeLiteral(rowv.Row[iInfo.ColumnName].ToString())));
                    }

                    using (var cmd = new NpgsqlCommand(statement, Connection))
                    {
                        // Only non-geometry columns become real parameters, since the geometry
                        // parameter names are already gone from the text.
                        foreach (var iInfo in insertParamsInfo.Where(pi => !pi.IsGeom))
                        {
                            cmd.Parameters.Add(iInfo.ParameterName, iInfo.ParameterType, iInfo.Size, iInfo.ColumnName);
                        }
                        foreach (NpgsqlParameter prm in cmd.Parameters)
                        {
                            prm.Value = rowv.Row[prm.SourceColumn];
                        }
                        res = (cmd.ExecuteNonQuery() > 0);
                    }
                }

                // ModifiedCurrent returns rows that were changed since the last AcceptChanges,
                // giving access to both their current and original values.
                foreach (DataRowView rowv in new DataView(dt, "", "", DataViewRowState.ModifiedCurrent))
                {
                    var statement = updateStr;
                    // Bei Geom spez. ParameterName ersetzen 
                    foreach (var uInfo in updtParamsInfo.Where(pi => pi.IsGeom))
                    {
                        statement = statement.Replace(uInfo.ParameterName, rowv.Row.IsNull(uInfo.ColumnName) ? "NULL" : GetExpression(IGisData.DbExpression.AsText, EscapeLiteral(rowv.Row[uInfo.ColumnName].ToString())));
                    }

                    using (var cmd = new NpgsqlCommand(statement, Connection))
                    {
                        // The WHERE clause binds the key columns with their original values. A row
                        // whose key was edited is therefore still found by its old key.
                        foreach (var uInfo in updtParamsInfo.Where(pi => !pi.IsGeom).Union(keyInfos))
                        {
                            cmd.Parameters.Add(uInfo.ParameterName, uInfo.ParameterType, uInfo.Size, uInfo.ColumnName);
                        }

                        foreach (NpgsqlParameter prm in cmd.Parameters)
                        {
                            // Key parameters take the row's original value while all other
                            // parameters take the current value.
                            prm.Value = keyInfos.Any(k => k.ColumnName == prm.SourceColumn) ? rowv.Row[prm.SourceColumn, DataRowVersion.Original] : rowv.Row[prm.SourceColumn];
                        }
                        res = (cmd.ExecuteNonQuery() > 0);
                    }
                }
            }
            finally
            {
                CloseConnection();
            }
            return (res);
        }

        /// <summary>
        /// Compares schema and table name upper-cased, so the check is case-insensitive; an empty
        /// schema means the default schema. Tables and views both count.
        /// </summary>
        public bool TableExists(String tableName, String schema = "")
        {
            var defSchema = GetSchema(schema).ToUpper();
            return (Boolean)ExecuteScalar(String.Format("SELECT EXISTS (SELECT * FROM information_schema.tables WHERE upper(table_schema) = '{0}' AND upper(table_name) = '{1}')", EscapeLiteral(defSchema.ToUpper()), EscapeLiteral(tableName.ToUpper())));
        }
        /// <summary>
        /// Same check as TableExists but only for ordinary tables, whose information_schema
        /// table_type is BASE TABLE.
        /// </summary>
        public bool TableExistsBase(String tableName, String schema = "")
        {
            var defSchema = GetSchema(schema).ToUpper();
            return (Boolean)ExecuteScalar(String.Format("SELECT EXISTS (SELECT * FROM information_schema.tables WHERE upper(table_schema) = '{0}' AND upper(table_name) = '{1}' AND upper(table_type) = 'BASE TABLE')", EscapeLiteral(defSchema.ToUpper()), EscapeLiteral(tableName.ToUpper())));
        }
        /// <summary>
        /// Same check as TableExists but only for views.
        /// </summary>
        public bool TableExistsView(String tableName, String schema = "")
        {
            var defSchema = GetSchema(schema).ToUpper();
            return (Boolean)ExecuteScalar(String.Format("SELECT EXISTS (SELECT * FROM information_schema.tables WHERE upper(table_schema) = '{0}' AND upper(table_name) = '{1}' AND upper(table_type) = 'VIEW')", EscapeLiteral(defSchema.ToUpper()), EscapeLiteral(tableName.ToUpper())));
        }

        /// <summary>
        /// Builds an adapter whose SELECT lists the DataTable's columns in order. Insert, update
        /// and delete commands are created only when the table has at least one primary-key column;
        /// otherwise they stay unset.
        /// </summary>
        public NpgsqlDataAdapter GetAdapter(string schema, DataTable table, List<IColumn> pgColumns)
        {
            var tableName = HandleTableName(schema, table.TableName);
            var cols = table.Columns.Cast<DataColumn>().Select(c => c).ToList();
            var keyDataColumns = cols.Where(c => table.PrimaryKey.Select(pk => pk.ColumnName).ToList().Contains(c.ColumnName)).ToList();
            var dataColumns = cols.Where(c => !keyDataColumns.Select(pk => pk.ColumnName).Contains(c.ColumnName)).ToList();

            var insertParamsInfo = GetParameterInfo(cols, pgColumns);
            var updtParamsInfo = GetParameterInfo(dataColumns, pgColumns);
            var keyInfos = GetParameterInfo(keyDataColumns, pgColumns);

            var whereClause = keyInfos.Select(i => string.Format("{0} = {1}", HandleColumnName(i.ColumnName), i.ParameterName)).ToList().Join(" AND ");
            // The SELECT names exactly the columns present in the DataTable, so extra columns of
            // the database table are not read back.
            var selectStr = string.Format("SELECT {0} FROM {1}", insertParamsInfo.Select(pi => HandleColumnName(pi.ColumnName)).ToList().Join(", "), tableName);
            var deleteStr = string.Format("DELETE FROM {0} WHERE {1} ", tableName, whereClause);

            var insertParams = insertParamsInfo.Select(pi => pi.ParameterName).ToList().Join(", ");
            var insertCols = insertParamsInfo.Select(pi => HandleColumnName(pi.ColumnName)).ToList().Join(", ");
            var insertStr = string.Format("INSERT INTO {0} ( {1}) VALUES ({2})", tableName, insertCols, insertParams);

            var settClauseParams = updtParamsInfo.Where(pi => !pi.ColumnName.IsEqual("rowid")).Select(pi => string.Format("{0} = {1}", HandleColumnName(pi.ColumnName), pi.ParameterName));
            var updateStr = string.Format("UPDATE {0} SET {1} WHERE {2}", tableName, settClauseParams.ToList().Join(", "), whereClause);

            var adapter = new NpgsqlDataAdapter(selectStr, Connection);

            // Without key columns the WHERE clauses would be empty, so no update or delete command
            // is built here.
            if (keyDataColumns.Count > 0)
            {
                adapter.InsertCommand = new NpgsqlCommand(insertStr, Connection);
                adapter.UpdateCommand = new NpgsqlCommand(updateStr, Connection);
                adapter.DeleteCommand = new NpgsqlCommand(deleteStr, Connection);

                foreach (var iInfo in insertParamsInfo)
                {
                    adapter.InsertCommand.Parameters.Add(iInfo.ParameterName, iInfo.ParameterType, iInfo.Size, iInfo.ColumnName);
                }
                // ParameterInfo has no equality override, so Union keeps every entry and the
                // update command gets both the SET parameters and the key parameters.
                foreach (var uInfo in updtParamsInfo.Union(keyInfos))
                {
                    adapter.UpdateCommand.Parameters.Add(uInfo.ParameterName, uInfo.ParameterType, uInfo.Size, uInfo.ColumnName);
                }
                foreach (var kInfo in keyInfos)
                {
                    adapter.DeleteCommand.Parameters.Add(kInfo.ParameterName, kInfo.ParameterType, kInfo.Size, kInfo.ColumnName);
                }
            }
            return adapter;
        }

        /// <summary>
        /// Creates one ParameterInfo per DataTable column. The type comes from the matching
        /// database column found by case-insensitive name; columns with no database match default
        /// to Char.
        /// </summary>
        private List<ParameterInfo> GetParameterInfo(List<DataColumn> cols, List<IColumn> pgColumns)
        {
            var res = new List<ParameterInfo>();
            foreach (var col in cols)
            {
                // Char is the fallback when the DataTable column has no counterpart in pgColumns.
                NpgsqlDbType dbType = NpgsqlDbType.Char;
                IColumn foundCi = pgColumns.Find(x => string.Equals(x.Name, col.ColumnName, StringComparison.CurrentCultureIgnoreCase));
                if (foundCi != null)
                {
                    var pgCol = (PgColumn)foundCi;
                    dbType = pgCol.PgColType;
                    // When the database column type maps to Unknown, geometry is recognised either
                    // by the .NET type name of the DataTable column or by the column being named
                    // SP_GEOMETRY or GEOM.
                    if (pgCol.PgColType == NpgsqlDbType.Unknown)
                    {
                        var dataTypeName = col.DataType.Name.ToLower();
                        if (dataTypeName == "postgisgeometry" || dataTypeName == "geometry")
                        {
                            dbType = NpgsqlDbType.Geometry;
                        }
                        else if (col.ColumnName.IsIn("SP_GEOMETRY", "GEOM"))
                        {
                            dbType = NpgsqlDbType.Geometry;
                        }
                    }
                }
                // Names are @p plus a GUID without dashes, 32 hex digits, so they are unique per
                // call and one name cannot be a prefix of another, which UpdateDataTableGeom
                // relies on when it replaces names in SQL text.
                res.Add(new ParameterInfo { ParameterName = string.Format("@p{0}", Guid.NewGuid().ToString().Replace("-", "")), ParameterType = dbType, Size = 0, ColumnName = col.ColumnName });
            }
            return res;
        }

        /// <summary>
        /// Returns the enum description of the value GetTableType yields.
        /// </summary>
        public string GetTableTypeDescription(String tableName, String schema = "")
        {
            return GetTableType(tableName, schema).GetEnumDescription();
        }
        /// <summary>
        /// Checks for a base table first and then for a view, so up to two queries run; a name
        /// matching neither gives Undefined.
        /// </summary>
        public DbTableType GetTableType(String tblName, String schema = "")
        {
            if (TableExistsBase(tblName, schema))
            {
                return DbTableType.Table;
            }
            if (TableExistsView(tblName, schema))
            {
                return DbTableType.View;
            }
            return DbTableType.Undefined;
        }

        /// <summary>
        /// Lists non-template databases by name. As an iterator it opens the connection on the
        /// first MoveNext and closes it when enumeration ends or the enumerator is disposed.
        /// </summary>
        public IEnumerable<String> GetDatabaseList()
        {
            OpenConnection();
            try
            {
                var strQuery = "SELECT datname FROM pg_database WHERE datistemplate = false ORDER BY datname;";
                using (var cmd = new NpgsqlCommand(strQuery, Connection))
                {
                    using (var dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            yield return dr.GetString("datname");
                        }
                    }
                }
            }
            finally
            {
                CloseConnection();
            }
        }

        /// <summary>
        /// Lists tables and views from information_schema; an empty schema applies no schema
        /// filter. Runs lazily like GetDatabaseList.
        /// </summary>
        public IEnumerable<ITable> GetTables(String schema = "")
        {
            OpenConnection();
            try
            {
                // The schema filter compares upper-cased names, so the match is case-insensitive.
                string schemaStr = schema.IsNotEmpty() ? String.Format("WHERE upper(table_schema) = '{0}'", EscapeLiteral(schema.ToUpper())) : "";
                var strQuery = String.Format("SELECT * FROM information_schema.tables {0};", schemaStr);
                using (var cmd = new NpgsqlCommand(strQuery, Connection))
                {
                    using (var dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            yield return new PgTable
                            {
                                Name = dr.GetString("TABLE_NAME"),
                                Schema = dr.GetString("TABLE_SCHEMA"),
                                TableTypeName = dr.GetString("TABLE_TYPE")
                            };
                        }
                    }
                }
            }
            finally
            {
                CloseConnection();
            }
        }

        public IEnumerable<IColumn> GetColumns(String tableName, String schema = "")
        {
            return GetPgColumns(tableName, schema);
        }
        /// <summary>
        /// Reads column metadata from information_schema.columns for one table and yields a
        /// PgColumn for each row, numbered in read order through DefaultOrder. Runs lazily, so the
        /// queries run only when the result is enumerated.
        /// </summary>
        public IEnumerable<PgColumn> GetPgColumns(String tableName, String schema)
        {
            int defaultOrder = 0;
            String defSchema = GetSchema(schema);
            try
            {
                var strQuery = String.Format("SELECT * FROM information_schema.columns WHERE upper(table_schema) = '{0}' AND upper(table_name) = '{1}';", EscapeLiteral(defSchema.ToUpper()), EscapeLiteral(tableName.ToUpper()));
                // Alle Schlüssel in einer Tabelle
                var cols = GetPrimaryKeyColumnNames(tableName, schema);
                // Auch wenn nur 1 Schlüssel! Beim SQL-Schreiben werden auch alle PKs berücksichtigt, Diese Funktion muss deshalb die Basis sein
                String primKeyColumn = cols.FirstOrDefault();

                // The primary key lookup above runs through GetList, which opens and closes the
                // shared connection itself, so the connection is opened again here for the column
                // query.
                OpenConnection();
                using (var cmd = new NpgsqlCommand(strQuery, Connection))
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Int32 colLength = 0;
                            Int32 colDecPlaces = 0;
                            var colName = reader.GetString("column_name");
                            var colType = reader.GetString("data_type");
                            // The comparison is exact and case-sensitive, and only the first name
                            // returned by the key lookup is used, so with a composite key only one
                            // column is marked as primary key.
                            var isPrimaryKey = (colName == primKeyColumn);

                            switch (colType.ToLower())
                            {
                                case "character":
                                case "character varying":
                                case "text":
                                    // character_maximum_length is null for text or unbounded
                                    // varchar, and then the length is reported as 0.
                                    colLength = reader.IsDBNull(reader.GetOrdinal("character_maximum_length")) ? 0 : reader.GetInt32("character_maximum_length");
                                    break;
                                case "decimal":
                                case "double precision":
                                case "float":
                                case "numeric":
                                case "real":
                                    // Precision and scale are read without a null check, so these
                                    // reads require both values to be set in the row.
                                    colLength = reader.GetInt32("numeric_precision");
                                    colDecPlaces = reader.GetInt32("numeric_scale");
                                    break;
                                case "bigint":
                                case "integer":
                                case "serial":
                                case "smallint":
                                    colLength = reader.GetInt32("numeric_precision");
                                    colDecPlaces = 0;
                                    break;
                                case "date":
                                case "time":
                                case "timestamp":
                                    colLength = reader.GetInt32("datetime_precision");
                                    break;
                                // information_schema reports extension types such as PostGIS
                                // geometry as USER-DEFINED; the real type name comes from
                                // udt_name, for example geometry.
                                case "user-defined":
                                    colType = reader.GetString("udt_name");
                                    colLength = reader.IsDBNull(reader.GetOrdinal("character_maximum_length")) ? 0 : reader.GetInt32("character_maximum_length");
                                    break;
                                default:
                                    break;
                            }
                            yield return new PgColumn
                            {
                                IsPrimaryKey = isPrimaryKey,
                                Name = colName,
                                DisplayName = colName,
                                DataType = colType,
                                DataTypeLength = colLength,
                                DataTypeDecimalplaces = colDecPlaces,
                                DefaultOrder = defaultOrder,
                            };
                            defaultOrder++;
                        }
                    }
                }
            }
            finally
            {
                CloseConnection();
            }
        }

        /// <summary>
        /// Returns the column names in the order GetColumns yields them.
        /// </summary>
        public List<String> GetColumnList(String tableName, String schema = "")
        {
            return GetColumns(tableName, schema).Select(c => c.Name).ToList();
        }
        /// <summary>
        /// Case-insensitive existence check on schema, table and column name; an empty schema means
        /// the default schema.
        /// </summary>
        public bool ColumnExists(String tableName, String columnName, String schema = "")
        {
            String defSchema = GetSchema(schema);
            return (Boolean)ExecuteScalar(String.Format("SELECT EXISTS (SELECT * FROM information_schema.columns WHERE upper(table_schema) = '{0}' AND upper(table_name) = '{1}' AND upper(column_name) = '{2}')", EscapeLiteral(defSchema.ToUpper()), EscapeLiteral(tableName.ToUpper()), EscapeLiteral(columnName.ToUpper())));
        }
        /// <summary>
        /// Looks the column up in the cached reader schema of the table and returns the full name
        /// of its .NET type, for example System.String; throws when the column is not found.
        /// </summary>
        public String GetColumnDataType(String tableName, String columnName, String schema = "")
        {
            var schemaTable = GetSchemaTable(tableName, schema);
            schemaTable.DefaultView.RowFilter = String.Format("ColumnName = '{0}'", columnName);
            schemaTable.DefaultView.RowFilter = String.Format("ColumnName = '{0}'", columnName);
            if (schemaTable.DefaultView.Count == 0)
            {
                throw new Exception(String.Format("Die Spalte {0} ist nicht vorhanden.", columnName.Highlight()));
            }
            var result = ((Type)schemaTable.DefaultView[0]["DataType"]).FullName;
            return (result);
        }

        /// <summary>
        /// Builds a TableInfo from information_schema: one ColumnInfo per column with a .NET type
        /// name, size, nullability and default, followed by the table's CHECK and PRIMARY KEY
        /// constraints.
        /// </summary>
        public ITableInfo GetTableInfo(String tableName, String schema = "")
        {
            var deschema = GetSchema(schema);
            String strQuery = String.Format("SELECT * FROM information_schema.columns WHERE upper(table_schema) = '{0}' AND upper(table_name) = '{1}';", EscapeLiteral(deschema.ToUpper()), EscapeLiteral(tableName.ToUpper()));
            // Loaded without key information, since this is a plain metadata query and not a table
            // to be updated.
            DataTable schemaTable = GetDataTable("SchemaTable", strQuery, false);
            if (schemaTable == null)
            {
                return null;
            }
            var tableInfo = new TableInfo { TableName = tableName};
            var position = 0;
            foreach (DataRow colRow in schemaTable.Rows)
            {
                var colInfo = new ColumnInfo
                    {
                        ColumnName = colRow.GetString("column_name", ""),
                        AllowNull = !colRow.GetString("is_nullable", "").IsEqual("no"),
                        Position = position
                    };

                switch (colRow.GetString("data_type", "").ToLower())
                {
                    case "bool":
                    case "boolean":
                        colInfo.DataTypeFullName = typeof(Boolean).FullName;
                        break;
                    case "double precision":
                    case "float8":
                        colInfo.DataTypeFullName = typeof(Double).FullName;
                        break;
                    case "numeric":
                    case "decimal":
                    case "money":
                        colInfo.DataTypeFullName = typeof(Decimal).FullName;
                        colInfo.ColumnDecimalPlaces = colRow.GetInt32("numeric_scale", 0);
                        colInfo.ColumnSize = colRow.GetInt32("numeric_precision", 0);
                        break;
                    case "smallint":
                    case "int2":
                    case "integer":
                    case "int4":
                    case "bigint":
                    case "int8":
                    case "serial":
                    case "serial4":
                    case "bigserial":
                    case "serial8":
                        // Every integer and serial type, bigint included, maps to Int32 here.
                        colInfo.DataTypeFullName = typeof(Int32).FullName;
                        break;
                    case "char":
                    case "character":
                    case "character varying":
                    case "varchar":
                    case "text":
                        colInfo.DataTypeFullName = typeof(String).FullName;
                        colInfo.ColumnSize = colRow.GetInt32("character_maximum_length");
                        break;
                    case "date":
                    case "time":
                    case "time with time zone":
                    case "time without time zone":
                    case "timestamp":
                    case "timestamp with time zone":
                    case "timestamp without time zone":
                        colInfo.DataTypeFullName = typeof(DateTime).FullName;
                        break;
                    case "uuid":
                        colInfo.DataTypeFullName = typeof(Guid).FullName;
                        break;
                    case "user-defined":
                        // For a geometry column Find_SRID looks up its registered SRID; any error
                        // leaves the string empty. Example: SRID 4326 yields
                        // geometry(Geometry,4326), while empty or 0 yields just geometry.
                        var srid = string.Empty;
                        try
                        {
                            srid = ExecuteScalar(string.Format("SELECT Find_SRID('{0}', '{1}', '{2}')", EscapeLiteral(GetSchema(schema)), EscapeLiteral(tableName), EscapeLiteral(colInfo.ColumnName))).ToString();
                        }
                        catch { }

                        if (srid.IsEmpty() || srid == "0")
                        {
                            colInfo.DataTypeFullName = NpgsqlDbType.Geometry.ToString().ToLower();
                        }
                        else
                        {
                            colInfo.DataTypeFullName = string.Format("{0}(Geometry,{1})", NpgsqlDbType.Geometry.ToString().ToLower(), srid);
                        }
                        break;
                    case "xml":
                        colInfo.DataTypeFullName = typeof(System.Xml.Linq.XElement).FullName;
                        break;
                    default:
                        colInfo.DataTypeFullName = colRow.GetString("data_type", "");
                        break;
                }
                // Defaults of uuid columns are kept only when they equal newID(), which is
                // translated to uuid_generate_v4(); other uuid defaults are dropped.
                var defVal = colRow.GetString("column_default", "");
                if (defVal.IsNotEmpty())
                {
                    if (colInfo.DataTypeFullName == typeof(Guid).FullName)
                    {
                        if (defVal == "newID()")
                        {
                            colInfo.DefaultValue = "uuid_generate_v4()";
                        }
                    }
                    else
                    {
                        colInfo.DefaultValue = defVal;
                        // A default starting with nextval marks a serial-like column: AutoValue is
                        // set and the default cleared, so GetColumnCommand later emits serial
                        // instead of the sequence expression.
                        if (colInfo.DefaultValue.ToLower().StartsWith("nextval"))
                        {
                            colInfo.AutoValue = true;
                            colInfo.DefaultValue = "";
                        }
                    }
                }
                tableInfo.ColumnInfos.Add(colInfo);
                position++;
            }
            // Nun noch die Constrains
            SetConnection();
            try
            {
                // GetDataTable above closed and discarded the connection, so it is created and
                // opened again here for the constraint query.
                OpenConnection();
                // Constraints are matched by table name only, without a schema filter.
                using (var cmd = new NpgsqlCommand(String.Format("select constraint_type, constraint_name from information_schema.table_constraints where upper(table_name)='{0}' ", EscapeLiteral(tableName.ToUpper())), Connection))
                {
                    cmd.CommandType = CommandType.Text;
                    using (NpgsqlDataReader dr = cmd.ExecuteReader())
                    if (dr.HasRows)
                    {
                        // Zeilen vorhanden
                        while (dr.Read())
                        {
                            var constraintType = dr.GetString(0);
                            var constraintName = dr.GetString(1);
                            var constraintInfo = new ConstraintInfo(constraintName);
                            switch (constraintType)
                            {
                                case "CHECK":
                                    constraintInfo.Type = ConstraintInfo.ConstraintType.CheckConstraint;
                                    break;
                                case "PRIMARY KEY":
                                    constraintInfo.Type = ConstraintInfo.ConstraintType.PrimaryKey;
                                    break;
                            }
                            // Column and check-clause lookups use a separate connection because
                            // the constraint reader is still open on the shared connection, and a
                            // connection serves one open reader at a time.
                            var strQuery2 = String.Format("select column_name from information_schema.constraint_column_usage where upper(table_name)='{0}' and upper(constraint_name)='{1}';", EscapeLiteral(tableName.ToUpper()), EscapeLiteral(constraintName.ToUpper()));
                            using (var con2 = new NpgsqlConnection(ConnectionString()))
                            {
                                con2.Open();
                                using (var cmd2 = new NpgsqlCommand(strQuery2, con2))
                                {
                                    cmd2.CommandType = CommandType.Text;
                                    var dr2 = cmd2.ExecuteReader();
                                    // Zeilen vorhanden
                                    if (dr2.HasRows)
                                    {
                                        while (dr2.Read())
                                        {
                                            constraintInfo.ColumnNames.Add(dr2.GetString(0));
                                        }
                                    }
                                }
                            }
                            // Only CHECK constraints get their clause; other constraint types keep
                            // whatever default Type the ConstraintInfo has.
                            if (constraintInfo.Type == ConstraintInfo.ConstraintType.CheckConstraint)
                            {
                                // Muss noch den Check-Constraint holen
                                strQuery2 = String.Format("select check_clause from information_schema.check_constraints where upper(constraint_name)='{0}';", EscapeLiteral(constraintName.ToUpper()));
                                using (var con2 = new NpgsqlConnection(ConnectionString()))
                                {
                                    con2.Open();
                                    using (var cmd2 = new NpgsqlCommand(strQuery2, con2))
                                    {
                                        cmd2.CommandType = CommandType.Text;
                                        var dr2 = cmd2.ExecuteReader();
                                        // Zeilen vorhanden
                                        if (dr2.HasRows)
                                        {
                                            while (dr2.Read())
                                            {
                                                // Should the name match several rows, the last
                                                // clause read wins.
                                                constraintInfo.Constraint = dr2.GetString(0);
                                            }
                                        }
                                    }
                                }
                            }
                            tableInfo.ConstraintInfos.Add(constraintInfo);
                        }
                    }
                    else
                    {
                        // Keine Zeilen vorhanden
                        return (tableInfo);
                    }
                }
            }
            finally
            {
                CloseConnection();
            }
            return (tableInfo);
        }

        /// <summary>
        /// Passes the quoted schema-qualified name to pg_total_relation_size and returns the
        /// pg_size_pretty text followed by " KB".
        /// </summary>
        public String GetTableSize(String tableName, String schema = "")
        {
            var strQuery = String.Format("SELECT pg_size_pretty(pg_total_relation_size('{0}'));", EscapeLiteral(HandleTableName(schema, tableName)));
            return (String.Format("{0} KB", ExecuteScalar(strQuery)));
        }

        /// <summary>
        /// An empty schema falls back to DefaultSchema().
        /// </summary>
        public String GetSchema(String schema)
        {
            return (schema.IsNotEmpty() ? schema : DefaultSchema());
        }

        /// <summary>
        /// Doubles single quotes and then passes the result to Quote with single quote marks; for
        /// example it's becomes it''s before quoting.
        /// </summary>
        public String QuoteValue(String value)
        {
            return value.Replace("'", "''").Quote("'", "'");
        }
        /// <summary>
        /// Doubles single quotes so the value can be placed inside a single-quoted SQL literal, for
        /// example it's becomes it''s; null is returned as null.
        /// </summary>
        private static String EscapeLiteral(String value)
        {
            return value == null ? null : value.Replace("'", "''");
        }
        /// <summary>
        /// Passes the date text to Quote with single quote marks, without escaping.
        /// </summary>
        public String HandleDate(String value)
        {
            return value.Quote("'", "'");
        }
        /// <summary>
        /// Qualifies the table name with the default schema.
        /// </summary>
        public String HandleTableName(String tableName)
        {
            return (HandleNames(new[] { GetSchema(""), tableName }));
        }
        /// <summary>
        /// Example: schema "" and table Roads give the default schema joined to Roads by a dot,
        /// each part passed to Quote with double quotes.
        /// </summary>
        public String HandleTableName(String schema, String tableName)
        {
            return (HandleNames(new[] { GetSchema(schema), tableName }));
        }
        /// <summary>
        /// A single part, so the column name is quoted but never qualified.
        /// </summary>
        public String HandleColumnName(String columnName)
        {
            return (HandleNames(columnName));
        }
        /// <summary>
        /// Translates an abstract expression into PostgreSQL SQL text. Arguments are inserted
        /// verbatim, so callers pass already quoted identifiers or escaped text; most cases read
        /// only arguments[0].
        /// </summary>
        public string GetExpression(IGisData.DbExpression expression, params String[] arguments)
        {
            switch (expression)
            {
                // String-Expressions
                case IGisData.DbExpression.Len:
                    return (string.Format("LENGTH(({0})::text)", arguments[0]));
                // DateTime-Expressions
                case IGisData.DbExpression.Day:
                case IGisData.DbExpression.Month:
                case IGisData.DbExpression.Year:
                    // The enum member name becomes the field name, for example EXTRACT(Year FROM
                    // "d").
                    return (string.Format("EXTRACT({0} FROM {1})", expression, arguments[0]));
                    // Conditional-Expressions
                case IGisData.DbExpression.IsNull:
                    // Returns arguments[1] when arguments[0] is null, otherwise arguments[0].
                    return (string.Format("CASE WHEN {0} IS NULL THEN {1} ELSE {2} END", arguments[0], arguments[1], arguments[0]));
                // Misc
                case IGisData.DbExpression.CastDateTime:
                    return (string.Format("({0})::date", arguments[0]));
                case IGisData.DbExpression.CastInteger:
                    return (string.Format("({0})::int", arguments[0]));
                case IGisData.DbExpression.CastXml:
                    return (string.Format("({0})::xml", arguments[0]));
                case IGisData.DbExpression.FromText:
                    return (string.Format("('{0}')::geometry", arguments[0]));
                case IGisData.DbExpression.CastText:
                    // An empty second argument casts to text; otherwise it is used as the varchar
                    // length, for example varchar(50).
                    if (arguments[1].IsEmpty())
                    {
                        return (string.Format(" ({0})::text", arguments[0]));
                    }
                    return (string.Format("({0})::varchar({1})", arguments[0], arguments[1]));
                case IGisData.DbExpression.StrCat:
                    return (String.Join(" || ", arguments));
                case IGisData.DbExpression.False:
                    return "False";
                case IGisData.DbExpression.True:
                    return "True";
                // Geo-PostGis
                case IGisData.DbExpression.AsText:
                    // AsText builds a geometry from WKT text; an optional second argument is
                    // passed to ST_GeomFromText as the SRID.
                    if (arguments.Length > 1)
                    {
                        return string.Format("ST_GeomFromText('{0}', {1})", arguments[0], arguments[1]);
                    }
                    else
                    {
                        return string.Format("ST_GeomFromText('{0}')", arguments[0]);
                    }
                // GeomText is the opposite direction: geometry to WKT text, used by
                // GetSelectAllQuery.
                case IGisData.DbExpression.GeomText:
                    return string.Format("ST_AsText({0})", arguments[0]);
                default:
                    // Any other expression becomes a function call named after the enum member
                    // with the first argument.
                    return (string.Format("{0}({1})", expression, arguments[0]));
            }
        }
        /// <summary>
        /// Same result as HandleTableName(schema, name); used for index and function names.
        /// </summary>
        public String HandleSchemaQualifiedName(String schema, String name)
        {
            return (HandleNames(new[] { GetSchema(schema), name }));
        }
        /// <summary>
        /// Empty parts are skipped, so a missing schema never leaves a leading dot; the rest are
        /// each passed to Quote with double quotes and joined with a dot.
        /// </summary>
        public String HandleNames(params String[] values)
        {
            return (values.Where(v => v.IsNotEmpty()).Select(v => v.Quote("\"", "\"")).ToList().Join("."));
        }

        public string CreateSqlValue(String tableName, String colName, String val)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Ignores tableName and always returns the default schema.
        /// </summary>
        public String GetSchemaName(String tableName)
        {
            return (GetSchema(""));
        }

        /// <summary>
        /// Returns the reader schema of the table, with one row per column including its .NET
        /// DataType, loaded once per schema-qualified name and then served from _schemaTables.
        /// </summary>
        public DataTable GetSchemaTable(String tableName, String schema = "")
        {
            if (schema == "")
            {
                schema = DefaultSchema();
            }
            if (_schemaTables.IsNull())
            {
                _schemaTables = new Dictionary<string, DataTable>();
            }
            String schemaQualifiedName = HandleTableName(schema, tableName);
            // On a cache miss the table is queried with select * and only the reader's schema is
            // kept; the rows themselves are not read.
            if (!_schemaTables.ContainsKey(schemaQualifiedName))
            {
                SetConnection();
                try
                {
                    OpenConnection();
                    using (var cmd = new NpgsqlCommand(String.Format("select * From {0}", schemaQualifiedName), Connection))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (NpgsqlDataReader dr = cmd.ExecuteReader())
                        {
                            DataTable schemaTable = dr.GetSchemaTable();
                            _schemaTables.Add(schemaQualifiedName, schemaTable);
                        }
                    }
                }
                finally
                {
                    CloseConnection();
                }
            }
            return (_schemaTables[schemaQualifiedName]);
        }

        /// <summary>
        /// Runs query as text without parameters.
        /// </summary>
        public List<string> GetList(string query)
        {
            return GetList(query, CommandType.Text, null);
        }
        /// <summary>
        /// Returns the first column of each row as a string; rows whose first value is null are
        /// skipped, so the list can be shorter than the row count.
        /// </summary>
        public List<string> GetList(String cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            List<string> result = new List<string>();
            try
            {
                OpenConnection();
                using (var cmd = new NpgsqlCommand(cmdText, Connection))
                {
                    cmd.CommandType = cmdTyp;
                    cmd.Transaction = _transaction;
                    if (@params != null)
                    {
                        cmd.Parameters.AddRange(@params.Select(param => new NpgsqlParameter(param.Name, param.Value)).ToArray());
                    }
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                result.Add(reader[0].ToString());
                            }
                        }
                    }
                }
            }
            finally
            {
                CloseConnection();
            }
            return (result);
        }
        /// <summary>
        /// Lazily passes through the items of the parameterised overload.
        /// </summary>
        public IEnumerable<object> GetEnumerable(string query)
        {
            foreach (var itm in GetEnumerable(query, CommandType.Text, null))
            {
                yield return (itm);
            }
        }
        /// <summary>
        /// Yields the raw first-column value of each row, skipping nulls. Being an iterator, the
        /// connection is opened on the first MoveNext and closed when enumeration ends or is
        /// disposed.
        /// </summary>
        public IEnumerable<object> GetEnumerable(String cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            try
            {
                OpenConnection();
                using (var cmd = new NpgsqlCommand(cmdText, Connection))
                {
                    cmd.CommandType = cmdTyp;
                    cmd.Transaction = _transaction;
                    if (@params != null)
                    {
                        cmd.Parameters.AddRange(@params.Select(param => new NpgsqlParameter(param.Name, param.Value)).ToArray());
                    }
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                yield return (reader[0]);
                            }
                        }
                    }
                }
            }
            finally
            {
                CloseConnection();
            }
        }

        /// <summary>
        /// Runs query as text with no parameters and no explicit timeout.
        /// </summary>
        public object ExecuteScalar(string query)
        {
            return ExecuteScalar(query, CommandType.Text, null);
        }
        /// <summary>
        /// Runs query as text with the given timeout in seconds.
        /// </summary>
        public Object ExecuteScalar(String query, Int32 timeoutVal)
        {
            return ExecuteScalar(query, CommandType.Text, timeoutVal, null);
        }
        public object ExecuteScalar(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            return ExecuteScalar(cmdText, cmdTyp, null, @params);
        }
        /// <summary>
        /// Returns the first column of the first row, or null when there are no rows. Any exception
        /// is rethrown as a new Exception whose message has the command text appended, with the
        /// original as inner exception.
        /// </summary>
        public object ExecuteScalar(String cmdText, CommandType cmdTyp, Int32? timeout, List<IDatabase.DataParameter> @params)
        {
            try
            {
                SetConnection();
                try
                {
                    OpenConnection();
                    using (var cmd = new NpgsqlCommand(cmdText, Connection))
                    {
                        cmd.CommandType = cmdTyp;
                        // The timeout argument wins over the Timeout property; when both are null
                        // the command keeps the Npgsql default.
                        if (timeout != null)
                        {
                            cmd.CommandTimeout = (Int32)timeout;
                        }
                        else if (Timeout != null)
                        {
                            cmd.CommandTimeout = (Int32)Timeout;
                        }

                        if (@params != null)
                        {
                            foreach (var param in @params)
                            {
                                var p = new NpgsqlParameter(param.Name, param.Value);
                                cmd.Parameters.Add(p);
                            }
                        }
                        return (cmd.ExecuteScalar());
                    }
                }
                finally
                {
                    CloseConnection();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message + Environment.NewLine + cmdText, ex);
            }
        }

        /// <summary>
        /// Runs the command as text with no parameters and the Timeout property, if set.
        /// </summary>
        public int ExecuteNonQuery(string query)
        {
            return ExecuteNonQuery(query, CommandType.Text, null, null);
        }
        public int ExecuteNonQuery(String cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            return ExecuteNonQuery(cmdText, cmdTyp, null, @params);
        }
        /// <summary>
        /// Returns the affected row count. Timeout handling and exception wrapping follow the same
        /// rules as ExecuteScalar.
        /// </summary>
        public int ExecuteNonQuery(String cmdText, CommandType cmdTyp, Int32? timeout, List<IDatabase.DataParameter> @params)
        {
            try
            {
                SetConnection();
                try
                {
                    OpenConnection();
                    using (var cmd = new NpgsqlCommand(cmdText, Connection))
                    {
                        cmd.CommandType = cmdTyp;
                        if (timeout != null)
                        {
                            cmd.CommandTimeout = (Int32)timeout;
                        }
                        else if (Timeout != null)
                        {
                            cmd.CommandTimeout = (Int32)Timeout;
                        }
                        if (@params != null)
                        {
                            foreach (var param in @params)
                            {
                                cmd.Parameters.Add(new NpgsqlParameter(param.Name, param.Value));
                            }
                        }
                        return cmd.ExecuteNonQuery();
                    }
                }
                finally
                {
                    CloseConnection();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message + Environment.NewLine + cmdText, ex);
            }
        }

        public bool UpdateDataSet(DataSet ds)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Maps newID() to uuid_generate_v4() and getDate() to CURRENT_DATE, and returns " DEFAULT
        /// value" with a leading space, or an empty string when the column has no default.
        /// </summary>
        private String GetDefaultValue(IColumnInfo columnInfo)
        {
            String defVal;
            switch (columnInfo.DefaultValue)
            {
                case "newID()":
                    defVal = "uuid_generate_v4()";
                    break;
                case "getDate()":
                    defVal = "CURRENT_DATE";
                    break;
                default:
                    defVal = columnInfo.DefaultValue;
                    break;
            }
            if (!String.IsNullOrEmpty(columnInfo.DefaultValue))
            {
                return (String.Format(" DEFAULT {0}", defVal));
            }
            return ("");
        }

        /// <summary>
        /// Returns an empty string when the name or type is missing. Example for Add: "Name"
        /// followed by the type from GetColumnType, then NOT NULL when nulls are not allowed, then
        /// the default clause. For Alter the type is preceded by TYPE and NOT NULL is left out.
        /// </summary>
        private String GetColumnCommand(IColumnInfo columnInfo, CommandAction action)
        {
            var result = new StringBuilder();
            if (String.IsNullOrEmpty(columnInfo?.ColumnName) || String.IsNullOrEmpty(columnInfo.DataTypeFullName))
            {
                return (result.ToString());
            }
            result.AppendFormat("{0} ", HandleColumnName(columnInfo.ColumnName));
            if (action == CommandAction.Alter)
            {
                result.Append("TYPE ");
            }
            // AutoValue columns are emitted as serial, which gives them a sequence-backed default
            // instead of the stored type.
            result.Append(columnInfo.AutoValue ? "serial " : GetColumnType(columnInfo.DataTypeFullName, columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces));
            if (action == CommandAction.Add)
            {
                if (!columnInfo.AllowNull)
                {
                    result.Append(" NOT NULL");
                }
            }

            var defVal = GetDefaultValue(columnInfo);
            if (defVal.IsNotEmpty())
            {
                if (action == CommandAction.Alter)
                {
                    result.Append("SET DEFAULT ");
                }
                result.Append(defVal);
            }
            return result.ToString();
        }
        /// <summary>
        /// Returns the clauses AlterColumn appends one by one to ALTER TABLE … ALTER COLUMN; an
        /// empty list means nothing is changed.
        /// </summary>
        private List<String> GetAlterColumnCommands(String tableName, IColumnInfo columnInfo, String schema = "")
        {
            var result = new List<String>();
            if (String.IsNullOrEmpty(columnInfo?.ColumnName) || String.IsNullOrEmpty(columnInfo.DataTypeFullName))
            {
                return (result);
            }
            // For an AutoValue column, the sequence is looked up by the name table_column_seq,
            // matched case-insensitively.
            if (columnInfo.AutoValue)
            {
                var seqName = String.Format("{0}_{1}_seq", tableName, columnInfo.ColumnName);
                var seqExists = (Boolean)ExecuteScalar(String.Format("SELECT EXISTS (SELECT * FROM pg_class c WHERE c.relkind = 'S' AND upper(relname) = '{0}')", EscapeLiteral(seqName.ToUpper())));
                // When the sequence is missing it is created here and set to the column's current
                // maximum, and only the SET DEFAULT nextval clause is returned; type, nullability
                // and default are then left unchanged. When it exists, the normal clauses below
                // are built.
                if (!seqExists)
                {
                    ExecuteScalar(String.Format("CREATE SEQUENCE {0};", seqName));
                    ExecuteScalar(String.Format("SELECT setval('{0}', (SELECT max({1}) FROM {2}))", EscapeLiteral(seqName), HandleColumnName(columnInfo.ColumnName), HandleTableName(schema, tableName)));
                    result.Add(String.Format("SET DEFAULT nextval('{0}'::regclass);", EscapeLiteral(seqName)));
                    return (result);
                }
            }
            // Converting to uuid replaces every existing value with a newly generated UUID rather
            // than converting the old values.
            if (columnInfo.DataTypeFullName == typeof(Guid).FullName)
            {
                result.Add("SET DATA TYPE UUID USING (uuid_generate_v4());");
            }
            else
            {
                result.Add(String.Format("SET DATA TYPE {0}", GetColumnType(columnInfo.DataTypeFullName, columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces)));
            }
            if (!columnInfo.AllowNull)
            {
                result.Add("SET NOT NULL");
            }
            else
            {
                result.Add("DROP NOT NULL");
            }

            // GetDefaultValue returns text beginning with a space, which yields SET  DEFAULT
            // value.
            var defVal = GetDefaultValue(columnInfo);
            if (defVal.IsNotEmpty())
            {
                result.Add(String.Format("SET {0}", defVal));
            }
            return (result);
        }
        /// <summary>
        /// Delegates type mapping to PgTableCreator, passing columnSize in two argument positions.
        /// </summary>
        private String GetColumnType(String dataTypeFullName, Int32 columnSize, Int32 numericDecimalPlaces)
        {
            return (PgTableCreator.SqlGetType(dataTypeFullName, columnSize, columnSize, numericDecimalPlaces));
        }

        /// <summary>
        /// The shared connection: null until SetConnection creates it, and set back to null by
        /// CloseConnection outside a transaction.
        /// </summary>
        private NpgsqlConnection Connection { get; set; }

        /// <summary>
        /// Creates the connection only if none exists, so a connection kept open for a transaction
        /// is reused.
        /// </summary>
        private void SetConnection()
        {
            if (Connection == null)
            {
                Connection = new NpgsqlConnection(ConnectionString());
            }
        }
        /// <summary>
        /// Returns a new, unopened connection to the postgres database; callers open and close it
        /// themselves.
        /// </summary>
        private NpgsqlConnection GetMasterConnection()
        {
            return new NpgsqlConnection(GetConnectionString(DbSettingsMaster));
        }
        /// <summary>
        /// Keeps the connection open while a transaction is active, because closing it would end
        /// that transaction.
        /// </summary>
        private void CloseConnection()
        {
            if (!HasTransaction && (Connection != null))
            {
                Connection.Close();
                Connection = null;
            }
        }
        /// <summary>
        /// Creates the connection if needed and opens it only when it is not already open, so
        /// nested or repeated calls are harmless.
        /// </summary>
        private void OpenConnection()
        {
            SetConnection();
            if (Connection.State != ConnectionState.Open)
            {
                Connection.Open();
            }
        }

        /// <summary>
        /// Throws if a transaction is already active, so transactions cannot be nested on one
        /// instance.
        /// </summary>
        public void BeginTransaction()
        {
            if (HasTransaction)
            {
                throw new NotSupportedException("Das DataBase-Objekt besitzt bereits eine Transaktion!");
            }
            SetConnection();
            try
            {
                OpenConnection();
                // Once _transaction is set, HasTransaction is true, so the CloseConnection in
                // finally leaves the connection open for the following calls.
                _transaction = Connection.BeginTransaction();
            }
            finally
            {
                CloseConnection();
            }
        }
        /// <summary>
        /// Does nothing when no transaction is active.
        /// </summary>
        public void CommitTransaction()
        {
            if (_transaction.IsNull())
            {
                return;
            }
            _transaction.Commit();
            CloseConnection();
            _transaction = null;
        }
        /// <summary>
        /// Does nothing when no transaction is active.
        /// </summary>
        public void RollbackTransaction()
        {
            if (_transaction.IsNull())
            {
                return;
            }
            _transaction.Rollback();
            CloseConnection();
            _transaction = null;
        }

        /// <summary>
        /// Builds CREATE TABLE from the column definitions of GetColumnCommand in Add form; columns
        /// with no name or type contribute empty entries to the list.
        /// </summary>
        public void CreateTable(ITableInfo tabInfo)
        {
            var colCommands = tabInfo.ColumnInfos.Select(c => GetColumnCommand(c, CommandAction.Add)).ToArray();
            var columns = colCommands.Join(",");
            var strQuery = String.Format("CREATE TABLE {0} ({1})", HandleTableName(tabInfo.TableSchema, tabInfo.TableName), columns);
            ExecuteNonQuery(strQuery);
        }

        public void CreateTable(System.Data.DataTable table)
        {
            throw new NotSupportedException();
        }

        public void CreateTable(System.Data.DataTable table, ref List<String> colList)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// An empty table name does nothing; CASCADE also drops objects depending on the table,
        /// such as views.
        /// </summary>
        public void DropTable(String tableName, String schema = "")
        {
            if (tableName.IsEmpty())
            {
                return;
            }
            var strQuery = String.Format("DROP TABLE If EXISTS {0} CASCADE ", HandleTableName(schema, tableName));
            ExecuteNonQuery(strQuery);
        }

        /// <summary>
        /// Adds one column using the same definition form as CreateTable.
        /// </summary>
        public void AddColumn(String tableName, IColumnInfo columnInfo, String schema = "")
        {
            var strQuery = String.Format("ALTER TABLE {0} ADD COLUMN {1};", HandleTableName(schema, tableName), GetColumnCommand(columnInfo, CommandAction.Add));
            ExecuteNonQuery(strQuery);
        }

        public void DropColumn(String tableName, String columnName, String schema = "")
        {
            var strQuery = String.Format("ALTER TABLE {0} DROP COLUMN {1};", HandleTableName(schema, tableName), HandleColumnName(columnName));
            ExecuteNonQuery(strQuery);
        }

        /// <summary>
        /// Issues one ALTER statement per clause from GetAlterColumnCommands, so a failure part way
        /// leaves the earlier clauses applied unless a transaction is active.
        /// </summary>
        public void AlterColumn(String tableName, IColumnInfo columnInfo, String schema = "")
        {
            var baseQuery = String.Format("ALTER TABLE {0} ALTER COLUMN {1}", HandleTableName(schema, tableName), HandleColumnName(columnInfo.ColumnName));
            var alterCommands = GetAlterColumnCommands(tableName, columnInfo, GetSchema(schema));
            foreach (var c in alterCommands)
            {
                ExecuteNonQuery(String.Format("{0} {1}", baseQuery, c));
            }
        }

        /// <summary>
        /// Builds a PRIMARY KEY or CHECK clause; for other constraint types the clause stays empty.
        /// The constraint name is inserted as given, without quoting.
        /// </summary>
        public void AddConstraint(String tableName, ConstraintInfo constraintInfo, String schema = "")
        {
            String conn = "";
            switch (constraintInfo.Type)
            {
                case ConstraintInfo.ConstraintType.PrimaryKey:
                    var cols = constraintInfo.ColumnNames.Select(c => HandleColumnName(c)).ToList().Join(", ");
                    conn = String.Format(" PRIMARY KEY({0})", cols);
                    break;
                case ConstraintInfo.ConstraintType.CheckConstraint:
                    conn = String.Format(" CHECK {0}", constraintInfo.Constraint);
                    break;
            }
            var strQuery = String.Format("ALTER TABLE {0} ADD CONSTRAINT {1} {2};", HandleTableName(schema, tableName), constraintInfo.Name, conn);
            ExecuteNonQuery(strQuery);
        }

        /// <summary>
        /// Reads the primary key column names from pg_index. The table name is cast to regclass,
        /// which requires the table to exist; the result is empty when the table has no primary
        /// key.
        /// </summary>
        public List<String> GetPrimaryKeyColumnNames(String tableName, String schema = "")
        {
            var strQuery = "SELECT  a.attname, format_type(a.atttypid, a.atttypmod) AS data_type " +
                           "FROM    pg_index i " +
                           "JOIN    pg_attribute a ON a.attrelid = i.indrelid " +
                           String.Format(" AND a.attnum = ANY(i.indkey) WHERE i.indrelid = '{0}'::regclass AND i.indisprimary;", EscapeLiteral(HandleTableName(schema, tableName)));
            return GetList(strQuery);
        }

        /// <summary>
        /// Returns null when the index info is missing or incomplete; otherwise looks up the key of
        /// the table in the default schema, ignoring the index's own schema.
        /// </summary>
        public List<String> GetPrimaryKeyColumnNames(IIndexInfo idxInfo)
        {
            if (idxInfo.IsNull() || (idxInfo.ColumnInfos.Count == 0) || idxInfo.IndexName.IsEmpty() || idxInfo.TableName.IsEmpty())
            {
                return (null);
            }
            return GetPrimaryKeyColumnNames(idxInfo.TableName);
        }

        /// <summary>
        /// Matches index and table names case-insensitively among ordinary tables, whose relkind is
        /// r, without filtering by schema; incomplete index info gives false.
        /// </summary>
        public bool IndexExists(IIndexInfo idxInfo)
        {
            if (idxInfo.IsNull() || (idxInfo.ColumnInfos.Count == 0) || idxInfo.IndexName.IsEmpty() || idxInfo.TableName.IsEmpty())
            {
                return (false);
            }
            var strQuery = String.Format("SELECT EXISTS (SELECT * FROM pg_class t, pg_class i, pg_index ix WHERE t.oid = ix.indrelid AND i.oid = ix.indexrelid AND t.relkind = 'r' AND upper(i.relname) = '{0}' AND upper(t.relname) = '{1}')", EscapeLiteral(idxInfo.IndexName.ToUpper()), EscapeLiteral(idxInfo.TableName.ToUpper()));
            return (Boolean)ExecuteScalar(strQuery);
        }

        /// <summary>
        /// Does nothing for incomplete index info, or for a spatial index without Bounds. Any
        /// existing index or key of the same name is dropped first, so the call recreates it.
        /// </summary>
        public void CreateIndex(IIndexInfo idxInfo)
        {
            if (idxInfo.IsNull() || idxInfo.ColumnInfos.IsNull() || (idxInfo.ColumnInfos.Count == 0) || idxInfo.IndexName.IsEmpty() || idxInfo.TableName.IsEmpty() || (idxInfo.Spatial && idxInfo.Bounds.IsNull()))
            {
                return;
            }
            DropIndex(idxInfo);
            String strQuery;
            // A spatial index uses GIST on the first listed column only.
            if (idxInfo.Spatial)
            {
                strQuery = String.Format("CREATE INDEX {0} ON {1} USING GIST ({2})", HandleNames(idxInfo.IndexName), HandleTableName(idxInfo.TableSchema, idxInfo.TableName), HandleColumnName(idxInfo.ColumnInfos.First().ColumnName));
            }
            else if (idxInfo.PrimaryKey)
            {
                strQuery = String.Format("ALTER TABLE {0} ADD CONSTRAINT {1} PRIMARY KEY ({2})", HandleTableName(idxInfo.TableSchema, idxInfo.TableName), HandleNames(idxInfo.IndexName), idxInfo.ColumnInfos.Select(c => HandleColumnName(c.ColumnName)).ToList().Join(", "));
            }
            else
            {
                // Without Unique the format leaves an extra space, giving CREATE  INDEX, which
                // PostgreSQL accepts.
                var columns = idxInfo.ColumnInfos.Select(ci => String.Format("{0} ASC", HandleColumnName(ci.ColumnName))).ToList();
                strQuery = String.Format("CREATE {0} INDEX {1} ON {2} ({3})", idxInfo.Unique ? "UNIQUE" : "", HandleNames(idxInfo.IndexName), HandleTableName(idxInfo.TableSchema, idxInfo.TableName), columns.Join(", "));
            }
            ExecuteNonQuery(strQuery);
        }

        /// <summary>
        /// Drops a primary key constraint or an index by name; incomplete index info does nothing.
        /// </summary>
        public void DropIndex(IIndexInfo idxInfo)
        {
            if (idxInfo.IsNull() || (idxInfo.ColumnInfos.Count == 0) || idxInfo.IndexName.IsEmpty() || idxInfo.TableName.IsEmpty())
            {
                return;
            }
            String strQuery = string.Empty;
            if (idxInfo.PrimaryKey)
            {
                // Finds the table's oid by name and schema, both compared upper-cased, so the
                // constraint is searched only on that table.
                var oidQuery = String.Format("SELECT pg_class.oid FROM pg_class JOIN pg_catalog.pg_namespace ON relnamespace = pg_catalog.pg_namespace.oid WHERE upper(relname) = '{0}' And upper(nspname)= '{1}'", EscapeLiteral(idxInfo.TableName.ToUpper()), EscapeLiteral(GetSchema(idxInfo.TableSchema).ToUpper()));
                var constrQuery = String.Format("SELECT * FROM pg_constraint WHERE conrelid = ({0}) AND upper(conname) = '{1}'", oidQuery, EscapeLiteral(idxInfo.IndexName.ToUpper()));
                // ExecuteScalar returns null when no constraint row matches, and then nothing is
                // dropped.
                if (ExecuteScalar(constrQuery) != null)
                {
                    strQuery = String.Format("ALTER TABLE {0} DROP CONSTRAINT {1} CASCADE", HandleTableName(idxInfo.TableSchema, idxInfo.TableName), HandleNames(idxInfo.IndexName));
                }
            }
            else if (idxInfo.Spatial)
            {
                // Indexes live in the table's schema, so the index name is qualified with it.
                strQuery = string.Format("DROP INDEX IF EXISTS {0} CASCADE", HandleSchemaQualifiedName(idxInfo.TableSchema, idxInfo.IndexName));
            }
            else // "normaler" uniqueIndex
            {
                strQuery = string.Format("DROP INDEX IF EXISTS {0} CASCADE", HandleSchemaQualifiedName(idxInfo.TableSchema, idxInfo.IndexName));
            }
            strQuery = string.Format(strQuery, idxInfo.TableName, idxInfo.IndexName);
            if (strQuery.IsNotEmpty())
            {
                ExecuteNonQuery(strQuery);
            }
        }

        /// <summary>
        /// Wraps the name in double quotes, so case and special characters are kept; the
        /// two-argument overload inserts the name verbatim.
        /// </summary>
        public void CreateDataBase(String databaseName)
        {
            CreateDataBase(@"""" + databaseName + @"""", null);
        }
        /// <summary>
        /// Creates the database over a separate connection to the postgres database, optionally
        /// copying from the given template.
        /// </summary>
        public void CreateDataBase(String databaseName, String template)
        {
            NpgsqlConnection cMaster = GetMasterConnection();
            try
            {
                if (cMaster.State != ConnectionState.Open)
                {
                    cMaster.Open();
                }
                using (var cmd = new NpgsqlCommand(string.IsNullOrEmpty(template) ? string.Format("CREATE DATABASE {0};", databaseName) :
                    string.Format("CREATE DATABASE {0} TEMPLATE={1};", databaseName, template), cMaster))
                {
                    cmd.ExecuteNonQuery();
                }
            }
            finally
            {
                if (cMaster != null)
                {
                    cMaster.Close();
                }
            }
        }

        /// <summary>
        /// Does nothing for incomplete info; otherwise drops the foreign key of the same name
        /// first, so the call recreates it.
        /// </summary>
        public void CreateRelationShip(IRelationShipInfo relInfo)
        {
            if (relInfo.IsNull() || relInfo.PrimaryKeyColumns.Count == 0 || relInfo.ForeignKeyColumns.Count == 0 || relInfo.ForeignKeyTableName.IsEmpty() || relInfo.PrimaryKeyTableName.IsEmpty())
            {
                return;
            }
            DropRelationShip(relInfo);
            var update = "";
            var delete = "";
            // Maps the relation type to referential actions: Restrict gives ON UPDATE CASCADE,
            // Cascade gives both ON UPDATE and ON DELETE CASCADE, Normal gives ON DELETE CASCADE,
            // and the others give no action clause.
            switch (relInfo.RelationShipType)
            {
                case RelationShipType.Restrict:
                    update = " ON UPDATE CASCADE";
                    break;
                case RelationShipType.Cascade:
                    update = " ON UPDATE CASCADE";
                    delete = " ON DELETE CASCADE";
                    break;
                case RelationShipType.Normal:
                    delete = " ON DELETE CASCADE";
                    break;
                case RelationShipType.None:
                    break;
                case RelationShipType.Undefined:
                    break;
                default:
                    break;
            }

            var foreignKeyCols = relInfo.ForeignKeyColumns.Select(k => HandleColumnName(k)).ToList();
            var primaryKeyCols = relInfo.PrimaryKeyColumns.Select(k => HandleColumnName(k)).ToList();
            var strQuery = String.Format("ALTER TABLE {0} ADD CONSTRAINT {1} FOREIGN KEY({2}) REFERENCES {3} ({4}){5}{6}; ", HandleTableName(relInfo.ForeignKeyTableSchema, relInfo.ForeignKeyTableName), HandleNames(relInfo.RelationShipName), foreignKeyCols.Join(", "), HandleTableName(relInfo.PrimaryKeyTableSchema, relInfo.PrimaryKeyTableName), primaryKeyCols.Join(", "), update, delete);
            ExecuteNonQuery(strQuery);
        }

        /// <summary>
        /// Uses IF EXISTS, so dropping a foreign key that is missing does not fail.
        /// </summary>
        public void DropRelationShip(IRelationShipInfo relInfo)
        {
            if (relInfo.IsNull() || relInfo.PrimaryKeyColumns.Count == 0 || relInfo.ForeignKeyColumns.Count == 0 || relInfo.ForeignKeyTableName.IsEmpty() || relInfo.PrimaryKeyTableName.IsEmpty())
            {
                return;
            }
            var strQuery = String.Format("ALTER TABLE {0} DROP CONSTRAINT IF EXISTS {1}", HandleTableName(relInfo.ForeignKeyTableSchema, relInfo.ForeignKeyTableName), HandleNames(relInfo.RelationShipName));
            ExecuteNonQuery(strQuery);
        }

        public void DropRelationShip(List<IRelationShipInfo> relInfos)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Checks for a foreign key constraint by table name and constraint name, both compared
        /// case-insensitively and without a schema filter.
        /// </summary>
        public Boolean RelationShipExists(IRelationShipInfo relInfo)
        {
            var strQuery = "SELECT EXISTS (SELECT tc.constraint_name, tc.table_name, kcu.column_name, ccu.table_name AS foreign_table_name, ccu.column_name AS foreign_column_name " +
                           "FROM   information_schema.table_constraints AS tc " +
                           "JOIN   information_schema.key_column_usage AS kcu ON tc.constraint_name = kcu.constraint_name " +
                           "JOIN   information_schema.constraint_column_usage AS ccu ON ccu.constraint_name = tc.constraint_name " +
                           String.Format(" WHERE constraint_type = 'FOREIGN KEY' AND upper(tc.table_name) = '{0}' AND upper(tc.constraint_name) = '{1}' )", EscapeLiteral(relInfo.ForeignKeyTableName.ToUpper()), EscapeLiteral(relInfo.RelationShipName.ToUpper()));
            return (Boolean)ExecuteScalar(strQuery);
        }

        /// <summary>
        /// Creates an AFTER trigger for the events set in TriggerType, replacing any trigger of the
        /// same name. TriggerFunction is appended verbatim, so it must hold the rest of the
        /// statement, for example FOR EACH ROW EXECUTE PROCEDURE f().
        /// </summary>
        public void CreateTrigger(ITriggerInfo trigInfo)
        {
            if (trigInfo.IsNull() || trigInfo.TriggerName.IsEmpty() || trigInfo.TableName.IsEmpty() || trigInfo.TriggerFunction.IsEmpty())
            {
                return;
            }
            DropTrigger(trigInfo);
            // Multiple flags are combined with OR, for example Insert plus Update gives AFTER
            // INSERT OR UPDATE.
            var strWhen = "AFTER";
            List<String> strTypes = new List<string>();
            if (trigInfo.TriggerType.HasFlag(TriggerType.Insert))
            {
                strTypes.Add("INSERT");
            }
            if (trigInfo.TriggerType.HasFlag(TriggerType.Update))
            {
                strTypes.Add("UPDATE");
            }
            if (trigInfo.TriggerType.HasFlag(TriggerType.Delete))
            {
                strTypes.Add("DELETE");
            }
            // Returns without creating a trigger when none of the three flags is set; the old
            // trigger has already been dropped at this point.
            if (strTypes.Count == 0)
            {
                return;
            }
            // Bei CREATE TRIGGER wird ein Trigger in der Datenbank neu erstellt.
            // Für jede Operation (INSERT, UPDATE, DELETE eventuell auch TRUNCATE) kann man eine Funktion (executeFunction) ausführen lassen.
            // Hier kann man auch die ausgelöste Abfrage (NEW.* und OLD.*) verwenden
            var strQuery = String.Format("CREATE TRIGGER {0} {1} {2} ON {3} {4}", HandleNames(trigInfo.TriggerName), strWhen, strTypes.Join(" OR "), HandleTableName(trigInfo.SchemaName, trigInfo.TableName), trigInfo.TriggerFunction);
            ExecuteNonQuery(strQuery);
        }

        public void DropTrigger(ITriggerInfo trigInfo)
        {
            if (trigInfo.IsNull() || trigInfo.TriggerName.IsEmpty())
            {
                return;
            }
            // IF EXISTS and CASCADE let the drop succeed whether or not the trigger exists.
            String strQuery = String.Format("DROP TRIGGER IF EXISTS {0} ON {1} CASCADE", HandleNames(trigInfo.TriggerName), HandleTableName(trigInfo.SchemaName, trigInfo.TableName));
            ExecuteNonQuery(strQuery);
        }

        /// <summary>
        /// Recreates the view from ViewSql. With AutoColumns it also creates rules that redirect
        /// UPDATE, INSERT and DELETE on the view to the named base table.
        /// </summary>
        public void CreateView(IViewInfo viewInfo)
        {
            if (viewInfo.ViewName.IsEmpty() || viewInfo.ViewSql.IsEmpty())
            {
                return;
            }
            // Dropping first with CASCADE also removes rules and objects that depend on the old
            // view.
            DropView(viewInfo);
            var strQuery = String.Format("CREATE VIEW {0} AS {1}", HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName), viewInfo.ViewSql);
            ExecuteNonQuery(strQuery);
            if (viewInfo.AutoColumns)
            {
                // Automatische Regeln für UPDATE, INSERT und DELETE (Quelle Basistabelle)
                var cols = GetColumnList(viewInfo.AutoColumnsTableName, viewInfo.AutoColumnsSchema);
                // Primary key names are compared unquoted against the column list before both are
                // quoted for the rule SQL.
                var primaryKeys = GetPrimaryKeyColumnNames(viewInfo.AutoColumnsTableName, viewInfo.AutoColumnsSchema);
                // Wenn keine Key-Column angegeben wurde, wird die letzte der Basistabelle gewertet.
                // (Minumum 1 Spalte bleibt in jedem Fall für SET / INSERT übrig!)
                if (primaryKeys.Count == 0)
                {
                    // Übersetzen (wegen Case-Sensitiv)
                    cols = cols.Select(c => HandleColumnName(c)).ToList();
                    // Example: base columns a, b, c without a key make c the key, giving UPDATE …
                    // SET "a" = NEW."a", "b" = NEW."b" WHERE "c" = NEW."c".
                    var pk = cols.LastOrDefault();
                    if (pk != null)
                    {
                        cols.Remove(pk);
                        primaryKeys.Add(pk);
                    }
                }
                else
                {
                    // Übersetzen (wegen Case-Sensitiv)
                    cols = cols.Where(c => !primaryKeys.Contains(c)).Select(c => HandleColumnName(c)).ToList(); // restliche Spalten
                    // Quoted after the column list has been filtered, so the comparison above uses
                    // the raw names.
                    primaryKeys = primaryKeys.Select(pk => HandleColumnName(pk)).ToList();
                }

                // Update rules match rows by the NEW key values, so updating a key through the
                // view looks for the row under its new key.
                var setSpecs = cols.Select(col => String.Format("{0} = NEW.{1}", col, col)).ToList().Join(", ");
                var whereSpecs = primaryKeys.Select(col => String.Format("{0} = NEW.{1}", col, col)).ToList().Join(" AND ");
                var updateStr = String.Format("CREATE RULE {0}_UPDATE AS ON UPDATE TO {1} DO INSTEAD UPDATE {2} SET {3} WHERE {4}", viewInfo.ViewName, HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName), HandleTableName(viewInfo.AutoColumnsSchema, viewInfo.AutoColumnsTableName), setSpecs, whereSpecs);
                ExecuteNonQuery(updateStr);

                // Union of two string lists removes duplicates, so each column is inserted once.
                var insertColumns = cols.Union(primaryKeys).Select(col => $"{col}").ToList().Join(", ");
                var insertValues = cols.Union(primaryKeys).Select(col => $"NEW.{col}").ToList().Join(", ");
                var insertStr = String.Format("CREATE RULE {0}_INSERT AS ON INSERT TO {1} DO INSTEAD INSERT INTO {2} ({3}) VALUES ({4})", viewInfo.ViewName, HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName), HandleTableName(viewInfo.AutoColumnsSchema, viewInfo.AutoColumnsTableName), insertColumns, insertValues);
                ExecuteNonQuery(insertStr);

                // Delete rules match the base row by the OLD key values of the deleted view row.
                var conditions = primaryKeys.Select(col => String.Format("{0} = OLD.{1}", col, col)).ToList();
                var deleteStr = String.Format("CREATE RULE {0}_DELETE AS ON DELETE TO {1} DO INSTEAD DELETE FROM {2} WHERE {3}", viewInfo.ViewName, HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName), HandleTableName(viewInfo.AutoColumnsSchema, viewInfo.AutoColumnsTableName), conditions.Join(" AND "));
                ExecuteNonQuery(deleteStr);
            }
        }

        public void DropView(IViewInfo viewInfo)
        {
            if (viewInfo.ViewName.IsEmpty())
            {
                return;
            }
            String strQuery = String.Format("DROP VIEW If EXISTS {0} CASCADE", HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName));
            ExecuteNonQuery(strQuery);
        }

        public void CreateStoredProcedure(IStoredProcedureInfo procInfo)
        {
            throw new NotSupportedException();
        }

        public void DropStoredProcedure(IStoredProcedureInfo procInfo)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Does nothing when name or body is missing; otherwise drops the existing function and
        /// creates it again with the given parameters, return type, body and language.
        /// </summary>
        public void CreateFunction(IFunctionInfo info)
        {
            if (info.IsNull() || info.Name.IsEmpty() || info.SQL.IsEmpty())
            {
                return;
            }
            DropFunction(info);

            // Parameters are wrapped in parentheses when they do not start with one, for example
            // "a int" becomes "(a int)".
            var funcParams = info.Params.Trim();
            if (!funcParams.StartsWith("("))
            {
                funcParams = String.Format("({0})", funcParams);
            }
            var createQuery = String.Format("CREATE OR REPLACE FUNCTION {0} {1} RETURNS {2} AS {3} {4}LANGUAGE {5}", HandleSchemaQualifiedName(info.Schema, info.Name), funcParams, info.ReturnDataTypeFullName, info.SQL, Environment.NewLine, info.Language);
            ExecuteNonQuery(createQuery);
        }

        /// <summary>
        /// Drops a function together with its dependents. With an empty Params, the argument types
        /// are looked up from pg_proc so the right signature is named.
        /// </summary>
        public void DropFunction(IFunctionInfo info)
        {
            if (info.IsNull() || info.Name.IsEmpty() || info.SQL.IsEmpty())
            {
                return;
            }
            var funcParams = info.Params.Trim();
            // Example: a function with integer and text arguments yields int4,text, which becomes
            // (int4,text) below; a failed lookup yields ().
            if (funcParams.IsEmpty())
            {
                funcParams = GetFunctionArguments(info.Name);
            }
            if (!funcParams.StartsWith("("))
            {
                funcParams = String.Format("({0})", funcParams); ;
            }
            var dropQuery = String.Format("DROP FUNCTION If EXISTS {0} {1} CASCADE", HandleSchemaQualifiedName(info.Schema, info.Name), funcParams);
            ExecuteNonQuery(dropQuery);
        }

        /// <summary>
        /// Reads proargtypes of the first function with this exact name and turns each type oid
        /// into its type name with one query per argument; any error gives an empty string.
        /// </summary>
        private String GetFunctionArguments(String functionName)
        {
            try
            {
                var strSql = String.Format("SELECT proargtypes FROM pg_proc WHERE proname = '{0}'", EscapeLiteral(functionName));
                // proargtypes is read as an array of unsigned type oids.
                var result = (uint[])ExecuteScalar(strSql);
                return (result.IsNull() || result.Length == 0) ? string.Empty : result.Select(num => ExecuteScalar(String.Format("SELECT typname FROM pg_type WHERE oid = {0}", num))).ToList().Join(",");
            }
            catch
            {
                return (string.Empty);
            }
        }

        /// <summary>
        /// The database is set only when configured, so an empty name leaves Npgsql's default
        /// database choice in place.
        /// </summary>
        private String GetConnectionString(PgSettings dbSettings)
        {
            var postgisCsb = new NpgsqlConnectionStringBuilder
            {
                Host = dbSettings.Server,
                Port = dbSettings.Port,
                Username = dbSettings.UserName,
                Password = dbSettings.Password
            };
            if (!string.IsNullOrEmpty(dbSettings.Database))
            {
                postgisCsb.Database = dbSettings.Database;
            }

            return postgisCsb.ConnectionString;
        }

        /// <summary>
        /// Uses the schema from the settings, or public when none is configured.
        /// </summary>
        public String DefaultSchema()
        {
            return (DbSettings.Schema.IsNotEmpty() ? DbSettings.Schema : DefaultSchemaName);
        }

        /// <summary>
        /// Creates the table in the default schema.
        /// </summary>
        public bool CreateTableFromDatatableWithContent(DataTable dataTable, string tableName)
        {
            return CreateTableFromDatatableWithContent(dataTable, tableName, DefaultSchema());
        }
        /// <summary>
        /// Creates a table from the DataTable's structure through PgTableCreator on the open
        /// connection, then inserts every row of dataTable through UpdateDataTable. The return
        /// value reflects only the creation step.
        /// </summary>
        public bool CreateTableFromDatatableWithContent(DataTable dataTable, string tableName, string schema)
        {
            // Tabelle mit Inhalt anlegen
            string newSchema = GetSchema(schema);
            OpenConnection();
            try
            {
                var ptc = new PgTableCreator
                {
                    Connection = Connection,
                    DestinationTableName = tableName,
                    DestinationTableSchema = newSchema
                };
                bool success = (ptc.CreateFromDataTable(dataTable) > 0);


                // Reads back the new, still empty table with key information, giving a target
                // whose columns and key match the database table.
                var tblEmpty = GetDataTable(tableName, GetSelectAllQuery(tableName, newSchema));
                foreach (DataRow row in dataTable.Rows)
                {
                    // Unchanged rows would be skipped by the adapter, so they are marked as added;
                    // ImportRow keeps that state, which turns every row into an INSERT.
                    if (row.RowState == DataRowState.Unchanged)
                    {
                        row.SetAdded();
                    }
                    tblEmpty.ImportRow(row);
                }
                UpdateDataTable(tblEmpty, newSchema);
                return (success);
            }
            finally
            {
                CloseConnection();
            }
        }

        /// <summary>
        /// Closes the shared connection unless a transaction is still active.
        /// </summary>
        public void Dispose()
        {
            CloseConnection();
        }

    }
}
