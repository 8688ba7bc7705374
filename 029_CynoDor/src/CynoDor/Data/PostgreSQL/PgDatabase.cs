/*
 * Puts a PostgreSQL/PostGIS database behind the IDatabase contract. It offers query helpers
 * (scalar, non-query, lists, lazy enumerations), DataTable loading and write-back with geometry
 * carried as WKT text, catalog lookups, DDL builders for tables, columns, constraints, indexes,
 * foreign keys, triggers, views and functions, and a single transaction. Most members share one
 * lazily created NpgsqlConnection: they call OpenConnection, do their work and call
 * CloseConnection in a finally. While a transaction is open, CloseConnection leaves that
 * connection open, so calls made between BeginTransaction and Commit or Rollback share it.
 * Identifiers are double-quoted by HandleNames and string literals are escaped by Hq before being
 * spliced into SQL text. Database-level work (existence check, CREATE DATABASE) runs on a separate
 * connection to the "postgres" database.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using static CynoDor.Data.DataTools;
using CynoDor.Contracts;
using CynoDor.Contracts.Data;
using CynoDor.Contracts.Gis;
using Npgsql;
using NpgsqlTypes;

namespace CynoDor.Data.PostgreSQL
{
    /// <summary>
    /// DataBase fÃ¼r PostGIS von PostgreSQL
    /// </summary>
    [ComVisible(false)]
    public class PgDatabase : IDatabase, IDisposable
    {
        /// <summary>
        /// Name des Providers
        /// </summary>
        public const string TypeString = "PostGIS";

        /// <summary>
        /// Cached connection string for the configured database. ConnectionString() builds it from
        /// DbSettings on first use, and it is then reused for the lifetime of this instance.
        /// </summary>
        private string _connectionString;
        /// <summary>
        /// Set by BeginTransaction and cleared by CommitTransaction or RollbackTransaction. While
        /// it is non-null, HasTransaction is true and CloseConnection keeps the shared connection
        /// open. Several read methods attach it to their commands.
        /// </summary>
        private NpgsqlTransaction _transaction;

        /// <summary>
        /// Cache of reader schema tables, keyed by the quoted schema-qualified table name (for
        /// example "public"."roads"). GetSchemaTable creates it on first use and only ever adds to
        /// it, so later column changes to a cached table are not reflected.
        /// </summary>
        private Dictionary<string, DataTable> _schemaTables;


        /// <summary>
        /// Das DBSet <see cref="PgSettings"/>.
        /// </summary>
        private PgSettings DbSettings { get; }

        /// <summary>
        /// StandardschemaName
        /// </summary>
        public static string DefaultSchemaName => "public";

        /// <summary>
        ///     Standardkonstruktor
        /// </summary>
        /// <param name="dbSettings">Das DBSet <see cref="PgSettings"/>.</param>
        public PgDatabase(PgSettings dbSettings)
        {
            // Both properties hold the same settings object. DbSet exposes it through the
            // interface, and DbSettings keeps the concrete PgSettings type needed by
            // GetConnectionString and DbSettingsMaster.
            this.DbSettings = dbSettings;
            this.DbSet = dbSettings;
        }

        /// <summary>
        /// Lazy accessor: the first call builds and stores the string, and later calls return the
        /// stored value without consulting DbSettings again.
        /// </summary>
        private string ConnectionString()
        {
            return this._connectionString ?? (_connectionString = this.GetConnectionString(this.DbSettings));
        }

        #region IDatabase Members

        /// <summary>
        /// Das DBSet
        /// </summary>
        public IDbSettings DbSet { get; }

        /// <summary>
        /// Der <see cref="PgSettings"/>.
        /// </summary>
        private PgSettings DbSettingsMaster
        {
            // Builds a new settings object on every access. It copies server, port and credentials
            // but names the "postgres" database with an empty schema, so GetMasterConnection can
            // reach the server even when the configured database does not exist yet.
            get
            {
                return new PgSettings(this.DbSettings.Server, this.DbSettings.Port, this.DbSettings.UserName, this.DbSettings.Password, "postgres", "");
            }
        }

        /// <summary>
        /// Zeigt an ob eine Transaktion vorhanden ist.
        /// </summary>
        public bool HasTransaction => this._transaction.IsNotNull();

        /// <summary>
        ///     Timeout in Millisekunden zum Abfragen der Datenbank
        /// </summary>
        public int? Timeout { get; set; }

        /// <summary>
        /// PrÃ¼ft ob die benannte Datenbank auf dem DBMS vorhanden ist.
        /// </summary>
        /// <param name="databaseName">Der Name der Datenbank</param>
        public bool DatabaseExists(string databaseName)
        {
            // Runs on its own master connection rather than the shared Connection. That connection
            // is closed in the finally whether or not a transaction is open on this instance.
            var connection = this.GetMasterConnection();
            try
            {
                if (connection.State != ConnectionState.Open)
                {
                    connection.Open();
                }

                // Both sides are uppercased, so the lookup ignores case: asking for "MyDb" matches
                // a catalog entry "mydb". The name is embedded as a literal escaped by Hq.
                using (var command = new NpgsqlCommand($"SELECT count(*) FROM pg_catalog.pg_database WHERE upper(datname) = {this.Hq(databaseName.ToUpper())};", connection))
                {
                    // count(*) comes back as a bigint. Any non-zero count means at least one
                    // matching database.
                    return command.ExecuteScalar().ConvertTo<long>() != 0L;
                }
            }
            finally
            {
                connection?.Close();
            }
        }

        /// <summary>
        /// LÃ¤dt die Tabellen passend zu der bestehenden Verbindung.
        /// </summary>
        /// <returns>Der DataSet</returns>
        public DataSet GetDataSet()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Holt die Daten der bestehenden Tabelle.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="query">Abfrage</param>
        /// <param name="addKey">Wird der PrimaryKey dem Datatable hinzugefÃ¼gt. Standar TRUE</param>
        /// <returns>DataTable mit den Daten der Tabelle.</returns>
        public DataTable GetDataTable(string tableName, string query, bool addKey = true)
        {
            // Text-command shortcut with no parameters. An empty query falls through to the
            // select-all statement built in the full overload.
            return this.GetDataTable(tableName, query, CommandType.Text, null, addKey);
        }

        /// <inheritdoc/>
        public string GetSelectAllQuery(string tableName, string schema, bool convertGeom = false)
        {
            // Without convertGeom the projection is simply "*". With it, the column list is read
            // from information_schema (a separate open/close of the shared connection), and
            // geometry columns are wrapped so they arrive as WKT text under their own name.
            var select = "*";
            if (convertGeom)
            {
                select = this.GetPgColumns(tableName, schema).Select(c =>
                    {
                        if (c.IsGeom)
                        {
                            // For a geometry column geom this yields ST_AsText("geom") "geom". The
                            // alias keeps the DataTable column name equal to the table column
                            // name, which UpdateDataTableGeom later relies on.
                            return $"{GetExpression(IGisData.DbExpression.ConvertGeomToWkt, this.HandleColumnName(c.Name))} {this.HandleColumnName(c.Name)}";
                        }
                        return this.HandleColumnName(c.Name);
                    }).ToList().Join(",");
            }
            // Example with columns id and geom in schema public: select "id",ST_AsText("geom")
            // "geom" from "public"."roads".
            return string.Format("select {0} from {1}", select, this.HandleTableName(schema, tableName));
        }

        /// <summary>
        /// Holt die Daten der bestehenden Tabelle.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <returns>DataTable mit den Daten der Tabelle.</returns>
        [Obsolete("Nicht benutzen -> ohne Schema")]
        public DataTable GetDataTable(string tableName)
        {
            // Passes an empty query, so the full overload selects every column of tableName from
            // the default schema.
            return this.GetDataTable(tableName, "", true);
        }

        /// <summary>
        /// Holt die Daten der bestehenden Tabelle.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="cmdText">Abfrage</param>
        /// <param name="cmdTyp">Abfrageart</param>
        /// <param name="params">Die Parameter der Abfrage</param>
        /// <param name="addKey">Wird der PrimaryKey dem Datatable hinzugefÃ¼gt. Standar TRUE</param>
        /// <returns>DataTable mit den Daten der Tabelle.</returns>
        public DataTable GetDataTable(string tableName, string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params, bool addKey = true)
        {
            // A fresh DataTable is filled on each call. The shared connection is opened before the
            // command is built and released in the finally.
            var cloneOfTable = new DataTable();
            this.OpenConnection();
            try
            {
                using (var command = new NpgsqlCommand(cmdText, this.Connection))
                {
                    command.CommandType = cmdTyp;
                    // Binding the open transaction, if any, lets the read see rows written earlier
                    // inside that transaction.
                    command.Transaction = this._transaction;

                    // An empty cmdText is replaced by a select-all over tableName in the default
                    // schema; any explicit schema is not consulted on this path.
                    command.CommandText = cmdText.IsNotEmpty(true) ? cmdText : this.GetSelectAllQuery(tableName, this.GetSchema(""));
                    if (@params.IsNotNull())
                    {
                        // Caller parameters are copied by name and value only. Npgsql infers each
                        // database type from the runtime type of the value.
                        command.Parameters.AddRange(@params.Select(param => new NpgsqlParameter(param.Name, param.Value)).ToArray());
                    }

                    var adapter = new NpgsqlDataAdapter(command);
                    if (addKey)
                    {
                        // AddWithKey makes Fill copy primary-key information into
                        // DataTable.PrimaryKey. UpdateDataTable and UpdateDataTableGeom build
                        // their WHERE clauses from that key, so tables loaded with addKey false
                        // cannot be matched row by row.
                        adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    }

                    adapter.SelectCommand.Transaction = this._transaction;
                    // Requests standard .NET types rather than Npgsql-specific value types, so
                    // column values are plain CLR objects.
                    adapter.ReturnProviderSpecificTypes = false;

                    // BeginInit and BeginLoadData suspend notifications, index maintenance and
                    // constraint checks during Fill. The matching End calls below re-enable them
                    // after the rows are in.
                    cloneOfTable.BeginInit();
                    cloneOfTable.BeginLoadData();

                    adapter.Fill(cloneOfTable);
                    // The name is set after Fill. The update methods use dt.TableName to look up
                    // column metadata and to build the target table name.
                    cloneOfTable.TableName = tableName;

                    cloneOfTable.EndLoadData();
                    cloneOfTable.EndInit();
                }
            }
            finally
            {
                // Outside a transaction this closes and discards the shared connection; inside one
                // it leaves the connection open.
                this.CloseConnection();
            }
            return cloneOfTable;
        }

        /// <summary>
        /// Holt die Daten der bestehenden Tabelle.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Schema in dem das Datatable liegt. public ist default</param>
        /// <returns>DataTable mit den Daten der Tabelle.</returns>
        public DataTable GetDataTableGeom(string tableName, string schema)
        {
            // Loads geometry columns as WKT text. This is the read half of UpdateDataTableGeom,
            // which converts WKT back with ST_GeomFromText.
            return GetDataTable(tableName, this.GetSelectAllQuery(tableName, this.GetSchema(schema), true));
        }

        /// <summary>
        ///     Aktualisiert die Daten des Datatable anhand des TableName und den Schemadaten.
        /// </summary>
        /// <param name="dt">Datatable</param>
        /// <returns>Erfolgsmeldung</returns>
        public bool UpdateDataTable(DataTable dt)
        {
            // Resolves the default schema and delegates to the schema-aware overload.
            return this.UpdateDataTable(dt, this.GetSchema(""));
        }

        /// <inheritdoc/>
        public bool UpdateDataTable(DataTable dt, string schema)
        {
            // Column metadata is fetched first, through its own open/close of the shared
            // connection, before the connection is opened for the update itself.
            var selectColumns = this.GetColumns(dt.TableName, schema).ToList();
            this.OpenConnection();
            try
            {
                // GetAdapter returns an adapter whose insert, update and delete commands use
                // generated parameter names tied to DataTable columns through SourceColumn.
                using (var adapter = this.GetAdapter(schema, dt, selectColumns))
                {
                    adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    adapter.SelectCommand.Transaction = this._transaction;
                    // DbCommandBuilder only generates commands that are still null on the adapter.
                    // When GetAdapter has already set all three (the table has a key), those are
                    // used; for a keyless table the builder has to derive them from the select.
                    using (var builder = new NpgsqlCommandBuilder(adapter))
                    {
                        dt.EndInit();
                        // Update runs insert, update or delete per row according to its RowState.
                        // AcceptChanges then marks every row Unchanged so a repeated call sends
                        // nothing.
                        adapter.Update(dt);
                        dt.AcceptChanges();
                        // True means only that no exception occurred; database errors surface as
                        // exceptions rather than a false result.
                        return true;
                    }
                }
            }
            finally
            {
                this.CloseConnection();
            }
        }

        /// <summary>
        ///     Aktualisiert die Daten des Datatable anhand des TableName und den Schemadaten.
        /// </summary>
        /// <param name="dt">Datatable</param>
        /// <returns>Erfolgsmeldung</returns>
        public bool UpdateDataTableGeom(DataTable dt)
        {
            // Resolves the default schema and delegates to the schema-aware overload.
            return this.UpdateDataTableGeom(dt, this.GetSchema(""));
        }

        /// <inheritdoc/>
        public bool UpdateDataTableGeom(DataTable dt, string schema)
        {
            // Writes a DataTable back by hand instead of through a DataAdapter, so geometry
            // columns can be converted from WKT. The SQL text is built once, and parameters are
            // then bound row by row for deletes, inserts and updates, in that order.
            var retVal = false;
            var selectColumns = this.GetColumns(dt.TableName, schema).ToList();
            var fullTableName = this.HandleTableName(schema, dt.TableName);
            var dataColumns = dt.Columns.Cast<DataColumn>().Select(c => c).ToList();
            // Key columns are those listed in dt.PrimaryKey. Every other column counts as a value
            // column.
            var keyDataColumns = dataColumns.Where(c => dt.PrimaryKey.ToList().Select(pk => pk.ColumnName).Contains(c.ColumnName)).ToList();
            var valueDataColumns = dataColumns.Where(c => !keyDataColumns.Select(kc => kc.ColumnName).Contains(c.ColumnName)).ToList();
            // GetParameterInfo draws fresh GUID-based names on each call, so the same column gets
            // different parameter names in paramInfosAll, valueInfos and keysInfos. The update
            // binds value and key sets side by side without name clashes.
            var paramInfosAll = GetParameterInfo(dataColumns, selectColumns);
            var valueInfos = GetParameterInfo(valueDataColumns, selectColumns);
            var keysInfos = GetParameterInfo(keyDataColumns, selectColumns);
            // Example for a two-column key: "id" = @p1a2b… AND "part" = @p9f0c…. Joined with AND
            // and reused by the delete and update statements.
            var keysSelectString = keysInfos.Select(i => $"{this.HandleColumnName(i.ColumnName)} = {i.ParameterName}").Join(" AND ");
            var deleteCommandString = $"DELETE FROM {fullTableName} WHERE {keysSelectString} ";
            var columnsReal = paramInfosAll.Select(pi => pi.ParameterName).ToList().Join(", ");
            var columnsReal2 = paramInfosAll.Select(pi => this.HandleColumnName(pi.ColumnName)).ToList().Join(", ");
            // Example: INSERT INTO "public"."roads" ( "id", "geom") VALUES (@pA…, @pB…). The
            // column order matches paramInfosAll.
            var insertCommandString = $"INSERT INTO {fullTableName} ( {columnsReal2}) VALUES ({columnsReal})";
            // Builds SET assignments for every value column except one named rowid
            // (case-insensitive), which is never written by the update.
            var updateCommandString = $"UPDATE {fullTableName} SET {valueInfos.Where(pi => !pi.ColumnName.IsEqual("rowid", true)).Select(pi => $"{this.HandleColumnName(pi.ColumnName)} = {pi.ParameterName}").Join(", ")} WHERE {keysSelectString}";
            try
            {
                this.OpenConnection();
                // Deleted rows have no Current version, so their key values must be read from the
                // Original version.
                foreach (DataRowView deletedDataRow in new DataView(dt, "", "", DataViewRowState.Deleted))
                {
                    using (var deleteCommand = new NpgsqlCommand(deleteCommandString, this.Connection))
                    {
                        foreach (var info in keysInfos)
                        {
                            // The fourth argument records the DataTable column name as
                            // SourceColumn. The loop below uses it to pick each parameter's value
                            // from the row.
                            deleteCommand.Parameters.Add(info.ParameterName, info.ParameterType, info.Size, info.ColumnName);
                        }

                        foreach (NpgsqlParameter param in deleteCommand.Parameters)
                        {
                            param.Value = deletedDataRow.Row[param.SourceColumn, DataRowVersion.Original];
                        }

                        // retVal is overwritten by every executed command. It reflects only the
                        // last statement run and stays false when no row was deleted, added or
                        // modified.
                        retVal = deleteCommand.ExecuteNonQuery() > 0;
                    }
                }

                foreach (DataRowView addedDataRow in new DataView(dt, "", "", DataViewRowState.Added))
                {
                    var workingInsertCommand = insertCommandString;
                    // Each geometry placeholder in the SQL text is replaced by
                    // ST_GeomFromText(@p…), so the server parses the WKT string. All generated
                    // names have the same length (@p plus 32 hex digits), so one name can never be
                    // found inside another.
                    foreach (var info in paramInfosAll.Where(pi => pi.IsGeom))
                    {
                        workingInsertCommand = workingInsertCommand.Replace(info.ParameterName,
                            this.GetExpression(IGisData.DbExpression.ConvertWktToGeom, info.ParameterName));
                    }

                    using (var insertCommand = new NpgsqlCommand(workingInsertCommand, this.Connection))
                    {
                        // Only non-geometry columns get typed parameters here; geometry values are
                        // added separately below as text.
                        foreach (var info in paramInfosAll.Where(pi => !pi.IsGeom))
                        {
                            insertCommand.Parameters.Add(info.ParameterName, info.ParameterType, info.Size, info.ColumnName);
                        }

                        foreach (NpgsqlParameter param in insertCommand.Parameters)
                        {
                            // Added rows have only a Current version, which the indexer returns by
                            // default.
                            param.Value = addedDataRow.Row[param.SourceColumn];
                        }

                        foreach (var info in paramInfosAll.Where(pi => pi.IsGeom))
                        {
                            // Geometry values are sent as text parameters. GetWktParameterValue
                            // turns null or DBNull into DBNull and anything else into its string
                            // form, so WKT loaded by GetDataTableGeom passes through unchanged.
                            insertCommand.Parameters.Add(info.ParameterName, NpgsqlDbType.Text).Value = GetWktParameterValue(addedDataRow.Row[info.ColumnName]);
                        }

                        retVal = insertCommand.ExecuteNonQuery() > 0;
                    }
                }

                // ModifiedCurrent selects rows whose state is Modified, viewed through their
                // current values.
                foreach (DataRowView modifiedDataRow in new DataView(dt, "", "", DataViewRowState.ModifiedCurrent))
                {
                    var workingUpdateCommand = updateCommandString;
                    // The same WKT-to-geometry wrapping as for inserts, applied only to value
                    // columns; key columns stay plain parameters in the WHERE clause.
                    foreach (var info in valueInfos.Where(pi => pi.IsGeom))
                    {
                        workingUpdateCommand = workingUpdateCommand.Replace(info.ParameterName,
                            this.GetExpression(IGisData.DbExpression.ConvertWktToGeom, info.ParameterName));
                    }

                    using (var updateCommand = new NpgsqlCommand(workingUpdateCommand, this.Connection))
                    {
                        // Key parameters are bound from the Original version of the row. A row
                        // whose key value itself was changed is therefore still matched by its
                        // original key.
                        foreach (var info in valueInfos.Where(pi => !pi.IsGeom).Union(keysInfos))
                        {
                            updateCommand.Parameters.Add(info.ParameterName, info.ParameterType, info.Size, info.ColumnName);
                        }

                        foreach (NpgsqlParameter param in updateCommand.Parameters)
                        {
                            param.Value = keysInfos.Any(k => k.ColumnName == param.SourceColumn) ? modifiedDataRow.Row[param.SourceColumn, DataRowVersion.Original] : modifiedDataRow.Row[param.SourceColumn];
                        }

                        foreach (var info in valueInfos.Where(pi => pi.IsGeom))
                        {
                            // Geometry values come from the current row version.
                            updateCommand.Parameters.Add(info.ParameterName, NpgsqlDbType.Text).Value = GetWktParameterValue(modifiedDataRow.Row[info.ColumnName]);
                        }

                        retVal = updateCommand.ExecuteNonQuery() > 0;
                    }
                }
            }
            finally
            {
                // Released only after all three phases. Inside a transaction the connection stays
                // open for the caller.
                this.CloseConnection();
            }

            return retVal;
        }

        /// <summary>
        ///     Zeigt an ob die Tabelle vorhanden ist.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        /// <returns>bool</returns>
        public bool TableExists(string tableName, string schema = "")
        {
            // information_schema.tables lists both base tables and views, so this is true for
            // either. The schema is defaulted and both names are compared in upper case.
            var schemaNew = this.GetSchema(schema).ToUpper();
            return
                (bool)this.ExecuteScalar($"SELECT EXISTS (SELECT * FROM information_schema.tables WHERE upper(table_schema) = {this.Hq(schemaNew.ToUpper())} AND upper(table_name) = {this.Hq(tableName.ToUpper())})");
        }

        /// <summary>
        ///     Gibt zurÃ¼ck ob die benannte Tabelle eine Basis-Tabelle ist.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        /// <returns>True, False</returns>
        public bool TableExistsBase(string tableName, string schema = "")
        {
            // Same lookup as TableExists, limited to rows whose table_type is BASE TABLE.
            var schemaNew = this.GetSchema(schema).ToUpper();
            return
                (bool)
                this.ExecuteScalar(string.Format(
                    "SELECT EXISTS (SELECT * FROM information_schema.tables WHERE upper(table_schema) = {0} AND upper(table_name) = {1} AND upper(table_type) = 'BASE TABLE')",
                    this.Hq(schemaNew.ToUpper()), this.Hq(tableName.ToUpper())));
        }

        /// <summary>
        ///     Gibt zurÃ¼ck ob die benannte Tabelle tatsÃ¤chlich eine Sicht(View) ist.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        /// <returns>True, False</returns>
        public bool TableExistsView(string tableName, string schema = "")
        {
            // Same lookup as TableExists, limited to rows whose table_type is VIEW.
            var schemaNew = this.GetSchema(schema).ToUpper();
            return (bool)this.ExecuteScalar($"SELECT EXISTS (SELECT * FROM information_schema.tables WHERE upper(table_schema) = {this.Hq(schemaNew.ToUpper())} AND upper(table_name) = {this.Hq(tableName.ToUpper())} AND upper(table_type) = 'VIEW')");
        }

        /// <summary>
        ///     Holt aufgrund der Tabelle, dem Schema und den SpaltenschemadatenÂ einen Adapter.
        /// </summary>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        /// <param name="table">Die Tabelle</param>
        /// <param name="pgColumns">Die Spalten</param>
        /// <returns>NpgsqlDataAdapter</returns>
        public NpgsqlDataAdapter GetAdapter(string schema, DataTable table, List<IColumn> pgColumns)
        {
            // Builds a DataAdapter for the DataTable's columns using the same SQL shapes as
            // UpdateDataTableGeom, without geometry conversion. The select lists exactly the
            // DataTable's columns, and each parameter is tied to its DataTable column through
            // SourceColumn so Update can fill it per row.
            var fullTableName = this.HandleTableName(schema, table.TableName);
            var dataColumns = table.Columns.Cast<DataColumn>().Select(c => c).ToList();
            var keyDataColumns = dataColumns.Where(c => table.PrimaryKey.ToList().Select(pk => pk.ColumnName).Contains(c.ColumnName)).ToList();
            var valueDataColumns = dataColumns.Where(c => !keyDataColumns.Select(kc => kc.ColumnName).Contains(c.ColumnName)).ToList();

            var paramInfosAll = this.GetParameterInfo(dataColumns, pgColumns);
            var valueInfos = this.GetParameterInfo(valueDataColumns, pgColumns);
            var keysInfos = this.GetParameterInfo(keyDataColumns, pgColumns);

            var keysSelectString = keysInfos.Select(i => $"{this.HandleColumnName(i.ColumnName)} = {i.ParameterName}").Join(" AND ");
            var selectCommandString = $"SELECT {paramInfosAll.Select(pi => this.HandleColumnName(pi.ColumnName)).Join(", ")} FROM {fullTableName}";
            var deleteCommandString = $"DELETE FROM {fullTableName} WHERE {keysSelectString} ";
            var columnsReal = paramInfosAll.Select(pi => pi.ParameterName).ToList().Join(", ");
            var columnsReal2 = paramInfosAll.Select(pi => this.HandleColumnName(pi.ColumnName)).ToList().Join(", ");
            var insertCommandString = $"INSERT INTO {fullTableName} ( {columnsReal2}) VALUES ({columnsReal})";
            var updateCommandString = $"UPDATE {fullTableName} SET {valueInfos.Where(pi => !pi.ColumnName.IsEqual("rowid", true)).Select(pi => $"{this.HandleColumnName(pi.ColumnName)} = {pi.ParameterName}").Join(", ")} WHERE {keysSelectString}";

            var retVal = new NpgsqlDataAdapter(selectCommandString, this.Connection);
            // Without primary-key columns no WHERE clause can be built, so only the select command
            // is set and any write commands are left to a command builder.
            if (keyDataColumns.Count <= 0)
            {
                return retVal;
            }

            retVal.InsertCommand = new NpgsqlCommand(insertCommandString, this.Connection);
            retVal.UpdateCommand = new NpgsqlCommand(updateCommandString, this.Connection);
            retVal.DeleteCommand = new NpgsqlCommand(deleteCommandString, this.Connection);
            foreach (var info in paramInfosAll)
            {
                retVal.InsertCommand.Parameters.Add(info.ParameterName, info.ParameterType, info.Size, info.ColumnName);
            }

            // Union removes nothing here: ParameterInfo has no equality override, so distinct
            // objects stay distinct and both value and key parameters are registered.
            foreach (var info in valueInfos.Union(keysInfos))
            {
                retVal.UpdateCommand.Parameters.Add(info.ParameterName, info.ParameterType, info.Size, info.ColumnName);
            }

            foreach (var info in keysInfos)
            {
                retVal.DeleteCommand.Parameters.Add(info.ParameterName, info.ParameterType, info.Size, info.ColumnName);
            }

            return retVal;
        }

        /// <summary>
        /// Holt die Parameter zu der Spaltenmenge anhand der Spaltendaten.
        /// </summary>
        /// <param name="cols">Die Spalten ohne Spaltendaten</param>
        /// <param name="pgColumns">Die Spalten mit Spaltendaten</param>
        /// <returns>Die Parameter</returns>
        private List<ParameterInfo> GetParameterInfo(List<DataColumn> cols, List<IColumn> pgColumns)
        {
            // Maps DataTable columns to typed parameter descriptions. A column with no metadata
            // match keeps Char. Otherwise the PgColumn's PgColType is used, and Unknown is refined
            // to Geometry when the .NET type is named geometry or postgisgeometry, or the column
            // is named SP_GEOMETRY or GEOM.
            var retVal = new List<ParameterInfo>();
            foreach (var col in cols)
            {
                var colType = NpgsqlDbType.Char;
                // The match is by name, ignoring case under the current culture. pgColumns must
                // hold PgColumn instances, because the match is cast to that type.
                var pgColumn = pgColumns.Find(x => string.Equals(x.Name, col.ColumnName, StringComparison.CurrentCultureIgnoreCase));
                if (pgColumn.IsNotNull())
                {
                    var x = (PgColumn)pgColumn;
                    colType = x.PgColType;
                    if (x.PgColType == NpgsqlDbType.Unknown)
                    {
                        var colname = col.DataType.Name.ToLower();
                        if (colname == "geometry" || colname == "postgisgeometry")
                        {
                            colType = NpgsqlDbType.Geometry;
                        }
                        else if ((col.ColumnName).IsIn("SP_GEOMETRY", "GEOM"))
                        {
                            colType = NpgsqlDbType.Geometry;
                        }
                    }
                }
                // Each parameter name is @p followed by a new GUID without hyphens: 32 hex digits,
                // unique per call and always of the same length.
                retVal.Add(new ParameterInfo
                {
                    ParameterName = $@"@p{Guid.NewGuid().ToString().Replace("-", "")}",
                    ParameterType = colType,
                    Size = 0,
                    ColumnName = col.ColumnName
                });
            }

            return retVal;
        }

        /// <summary>
        ///     Gibt die Typbeschreibung die benannte Tabelle zurÃ¼ck z.B. Table, View, Unknown.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public string GetTableTypeDescription(string tableName, string schema = "")
        {
            // Returns the enum's description text for Table, View or Unknown.
            return this.GetTableType(tableName, schema).GetEnumDescription();
        }

        /// <summary>
        ///     Gibt die Typ der benannte Tabelle zurÃ¼ck z.B. Table, View, Unknown.
        /// </summary>
        /// <param name="tblName">Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public DbTableType GetTableType(string tblName, string schema = "")
        {
            // Two round trips: base tables are checked first, then views. A name that is neither,
            // including one that does not exist, yields Unknown.
            if (this.TableExistsBase(tblName, schema))
            {
                return DbTableType.Table;
            }

            if (this.TableExistsView(tblName, schema))
            {
                return DbTableType.View;
            }

            return DbTableType.Unknown;
        }

        /// <summary>
        ///     Holt eine Liste mit allen Datenbanken die zum DBMS vorhanden sind.
        /// </summary>
        /// <returns>LÃ¤derliste</returns>
        public IEnumerable<string> GetDatabaseList()
        {
            // An iterator, so nothing runs until enumeration starts. The connection stays open
            // while the caller iterates, and the finally runs when enumeration ends or the
            // enumerator is disposed.
            this.OpenConnection();
            try
            {
                // Queries the configured database's connection and lists every non-template
                // database on the server, sorted by name.
                const string query = "SELECT datname FROM pg_database WHERE datistemplate = false ORDER BY datname;";
                using (var command = new NpgsqlCommand(query, this.Connection))
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            yield return reader.GetString("datname");
                        }
                    }
                }
            }
            finally
            {
                this.CloseConnection();
            }
        }

        /// <summary>
        ///     Ermittelt die Tabellenliste.
        /// </summary>
        /// <returns>Die Tabellenliste</returns>
        public IEnumerable<ITable> GetTables(string schema = "")
        {
            // An iterator like GetDatabaseList, so the connection opens at the first MoveNext. An
            // empty schema drops the WHERE clause, and rows from every schema, including system
            // schemas, are returned.
            this.OpenConnection();
            string schemaQuery = schema.IsNotEmpty() ? $"WHERE upper(table_schema) = {this.Hq(schema.ToUpper())}" : "";
            const string query = "SELECT * FROM information_schema.tables {0};";
            try
            {
                using (var command = new NpgsqlCommand(string.Format(query, schemaQuery), this.Connection))
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            yield return new PgTable
                            {
                                Name = reader.GetString("TABLE_NAME"),
                                Schema = reader.GetString("TABLE_SCHEMA"),
                                TableTypeName = reader.GetString("TABLE_TYPE")
                            };
                        }
                    }
                }
            }
            finally
            {
                this.CloseConnection();
            }
        }

        /// <summary>
        ///     Gibt die Spaltenliste zurÃ¼ck.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        /// <returns>Die Spaltenliste</returns>
        public IEnumerable<IColumn> GetColumns(string tableName, string schema = "")
        {
            return this.GetPgColumns(tableName, schema);
        }

        /// <summary>
        /// Ermittelt die Spaltenliste.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Das Schema in der Datenbank. Standart ist <see cref="PgDatabase.DefaultSchemaName" /></param>
        /// <returns>Die Spaltenliste</returns>
        public IEnumerable<PgColumn> GetPgColumns(string tableName, string schema)
        {
            // An iterator that yields one PgColumn per information_schema row. The primary-key
            // lookup runs before the shared connection is opened, through GetList's own
            // open/close.
            var dataType = "";
            int dataTypeLength = 0;
            int numericScale = 0;
            var defaultOrder = 0;
            schema = this.GetSchema(schema);
            var query =
                $"SELECT * FROM information_schema.columns WHERE upper(table_schema) = {this.Hq(schema.ToUpper())} AND upper(table_name) = {this.Hq(tableName.ToUpper())};";
            // Only the first key column name returned is remembered, so for a composite key a
            // single column gets IsPrimaryKey.
            var keyName = this.GetPrimaryKeyColumnNames(tableName, schema).FirstOrDefault();
            this.OpenConnection();
            try
            {
                using (var command = new NpgsqlCommand(query, this.Connection))
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Reset per row, so a type without length information does not inherit
                            // the previous column's values.
                            dataTypeLength = 0;
                            numericScale = 0;
                            var columnName = reader.GetString("column_name");
                            dataType = reader.GetString("data_type");
                            var isKey = columnName == keyName;

                            // Picks the size source by type family: character length for text
                            // types, precision for integers, precision and scale for decimals and
                            // floats, datetime precision for date and time types.
                            switch (dataType.ToLower())
                            {
                                case "text":
                                case "character":
                                case "character varying":
                                    dataTypeLength = reader.GetInt32("character_maximum_length");
                                    break;
                                case "serial":
                                case "smallint":
                                case "integer":
                                case "bigint":
                                    dataTypeLength = reader.GetInt32("numeric_precision");
                                    numericScale = 0;
                                    break;
                                case "decimal":
                                case "numeric":
                                case "real":
                                case "double precision":
                                case "float":
                                    dataTypeLength = reader.GetInt32("numeric_precision");
                                    numericScale = reader.GetInt32("numeric_scale");
                                    break;
                                case "timestamp":
                                case "date":
                                case "time":
                                    dataTypeLength = reader.GetInt32("datetime_precision");
                                    break;
                                // PostGIS and other extension types are reported as USER-DEFINED.
                                // The real type name, for example geometry, is taken from udt_name
                                // instead.
                                case "user-defined":
                                    dataType = reader.GetString("udt_name");
                                    dataTypeLength = reader.GetInt32("character_maximum_length");
                                    break;
                            }

                            yield return new PgColumn
                            {
                                IsPrimaryKey = isKey,
                                Name = columnName,
                                DisplayName = columnName,
                                DataType = dataType,
                                DataTypeLength = dataTypeLength,
                                DataTypeDecimalplaces = numericScale,
                                DefaultOrder = defaultOrder
                            };
                            // DefaultOrder is the zero-based position in the order the catalog
                            // rows were read.
                            defaultOrder++;
                        }
                    }
                }
            }
            finally
            {
                this.CloseConnection();
            }
        }

        /// <summary>
        ///     Gibt die Liste der Spaltennamen zurÃ¼ck.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        /// <returns>Die Spaltennamenliste</returns>
        public List<string> GetColumnList(string tableName, string schema = "")
        {
            // Name-only projection of GetColumns, with the same default-schema handling.
            var columns = GetColumns(tableName, schema);
            return columns.Select(c => c.Name).ToList();
        }

        /// <summary>
        ///     Zeigt an ob eine Spalte in der benannten Tabelle existiert.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="columnName">Spaltenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public bool ColumnExists(string tableName, string columnName, string schema = "")
        {
            // Case-insensitive existence check on schema, table and column name in
            // information_schema.columns.
            var schemaNew = this.GetSchema(schema);
            return (bool)this.ExecuteScalar(
                    $"SELECT EXISTS (SELECT * FROM information_schema.columns WHERE upper(table_schema) = {this.Hq(schemaNew.ToUpper())} AND upper(table_name) = {this.Hq(tableName.ToUpper())} AND upper(column_name) = {this.Hq(columnName.ToUpper())})");
        }

        /// <summary>
        ///     Gibt den Datentyp der benannten Spalte der benannten Tabelle zurÃ¼ck.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="columnName">Spaltenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public string GetColumnDataType(string tableName, string columnName, string schema = "")
        {
            // Uses the cached reader schema table from GetSchemaTable, so repeated calls for the
            // same table cost no query.
            var dt = this.GetSchemaTable(tableName, schema);
            dt.DefaultView.RowFilter = $"ColumnName = '{columnName}'";
            dt.DefaultView.RowFilter = $"ColumnName = '{columnName}'";
            if (dt.DefaultView.Count == 0)
            {
                throw new Exception($"Die Spalte {columnName.Highlight()} ist nicht vorhanden.");
            }

            // Returns the CLR type full name from the schema row, for example System.Int32. A
            // missing column throws instead of returning null.
            return ((System.Type)dt.DefaultView[0]["DataType"]).FullName;
        }

        /// <summary>
        /// LÃ¤dt die Tabellendetails der angegebenen Tabelle.
        /// </summary>
        /// <param name="tableName">Der Tabellenname</param>
        /// <param name="schema">Das Schema. Ist dieses nicht verfÃ¼gbar wird das Standardschema benutzt.</param>
        /// <returns>Die Tabellendetails.</returns>
        public ITableInfo GetTableInfo(string tableName, string schema = "")
        {
            // Builds a TableInfo in two phases. Column rows from information_schema.columns are
            // mapped to ColumnInfo with .NET type names, sizes, nullability and defaults.
            // Constraints are then read from information_schema and attached with their column
            // lists.
            var schemaNew = this.GetSchema(schema);
            var query =
                $"SELECT * FROM information_schema.columns WHERE upper(table_schema) = {this.Hq(schemaNew.ToUpper())} AND upper(table_name) = {this.Hq(tableName.ToUpper())};";
            // Loads catalog rows without key information, because they are only read and never
            // written back.
            var dt = this.GetDataTable("SchemaTable", query, false);
            if (dt == null)
            {
                return null;
            }

            var retval = new TableInfo { TableName = tableName };
            var defaultOrder = 0;
            foreach (DataRow dr in dt.Rows)
            {
                var column = new ColumnInfo();
                column.ColumnName = dr.GetString("column_name");
                // is_nullable holds YES or NO; only NO, compared case-insensitively, makes the
                // column non-nullable.
                column.AllowNull = !dr.GetString("is_nullable").IsEqual("no", true);
                // Position follows the order of rows in the result, counting from zero.
                column.Position = defaultOrder;
                var dataTypeName = dr.GetString("data_type").ToLower();
                switch (dataTypeName)
                {
                    case "boolean":
                    case "bool":
                        column.DataTypeFullName = typeof(bool).FullName;
                        break;
                    case "double precision":
                    case "float8":
                        column.DataTypeFullName = typeof(double).FullName;
                        break;
                    case "decimal":
                    case "numeric":
                    case "money":
                        // Decimal-like columns carry precision as ColumnSize and scale as
                        // ColumnDecimalPlaces, for example numeric(10,2) gives 10 and 2.
                        column.DataTypeFullName = typeof(decimal).FullName;
                        column.ColumnDecimalPlaces = dr.GetInt32("numeric_scale");
                        column.ColumnSize = dr.GetInt32("numeric_precision");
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
                        // Every integer and serial spelling maps to the System.Int32 type name.
                        column.DataTypeFullName = typeof(int).FullName;
                        break;
                    case "char":
                    case "character":
                    case "character varying":
                    case "varchar":
                    case "text":
                        column.DataTypeFullName = typeof(string).FullName;
                        column.ColumnSize = dr.GetInt32("character_maximum_length");
                        break;
                    case "date":
                    case "time":
                    case "time with time zone":
                    case "time without time zone":
                    case "timestamp":
                    case "timestamp with time zone":
                    case "timestamp without time zone":
                        column.DataTypeFullName = typeof(DateTime).FullName;
                        break;
                    case "uuid":
                        column.DataTypeFullName = typeof(Guid).FullName;
                        break;
                    case "user-defined":
                        var srid = string.Empty;
                        try
                        {
                            // Find_SRID is a PostGIS function that looks up the registered SRID of
                            // a geometry column. Any failure, for example an unregistered column,
                            // is swallowed and leaves srid empty.
                            srid = this.ExecuteScalar($"SELECT Find_SRID({this.Hq(this.GetSchema(schema))}, {this.Hq(tableName)}, {this.Hq(column.ColumnName)})").ToString();
                        }
                        catch { }
                        // An empty or zero SRID gives plain geometry; a found value such as 4326
                        // gives geometry(Geometry,4326).
                        if (srid.IsEmpty() || srid == "0")
                        {
                            column.DataTypeFullName = "geometry";
                        }
                        else
                        {
                            column.DataTypeFullName = $"{"geometry"}(Geometry,{srid})";
                        }
                        break;
                    case "xml":
                        column.DataTypeFullName = typeof(System.Xml.Linq.XElement).FullName;
                        break;
                    default:
                        column.DataTypeFullName = dr.GetString("data_type");
                        break;
                }
                // For Guid columns only newID() is kept, rewritten to uuid_generate_v4(). Other
                // types copy the default, and a nextval default (a sequence, as with serial)
                // becomes AutoValue with an empty default. For example
                // nextval('t_id_seq'::regclass) sets AutoValue.
                var defaultValue = dr.GetString("column_default");
                if (defaultValue.IsNotEmpty())
                {
                    if (column.DataTypeFullName == typeof(Guid).FullName)
                    {
                        if (defaultValue == "newID()")
                        {
                            column.DefaultValue = "uuid_generate_v4()";
                        }

                    }
                    else
                    {
                        column.DefaultValue = defaultValue;
                        if (column.DefaultValue.ToLower().StartsWith("nextval"))
                        {
                            column.AutoValue = true;
                            column.DefaultValue = "";
                        }
                    }
                }
                retval.ColumnInfos.Add(column);
                defaultOrder++;
            }
            // The first phase closed the shared connection through GetDataTable, so it is created
            // again before the constraint queries.
            this.SetConnection();

            try
            {
                this.OpenConnection();
                // Constraints are filtered by uppercased table name only; the schema is not part
                // of the filter.
                const string constraintQuery = "select constraint_type, constraint_name from information_schema.table_constraints where upper(table_name)={0} ";
                using (var command = new NpgsqlCommand(string.Format(constraintQuery, this.Hq(tableName.ToUpper())), this.Connection))
                {
                    command.CommandType = CommandType.Text;
                    using var reader = command.ExecuteReader();
                    // With no constraints, the column-only result is returned at once; the finally
                    // still closes the connection.
                    if (!reader.HasRows)
                    {
                        return retval;
                    }

                    while (reader.Read())
                    {
                        var constraintType = reader.GetString(0);
                        var constraintName = reader.GetString(1);
                        var constraintInfo = new ConstraintInfo(constraintName);
                        // Only CHECK and PRIMARY KEY set a Type. Other constraint kinds keep
                        // whatever the ConstraintInfo constructor set but are still added to the
                        // list.
                        switch (constraintType)
                        {
                            case "CHECK": constraintInfo.Type = ConstraintInfo.ConstraintType.Check; break;
                            case "PRIMARY KEY": constraintInfo.Type = ConstraintInfo.ConstraintType.PrimaryKey; break;
                        }
                        var columnsQuery = string.Format("select column_name from information_schema.constraint_column_usage where upper(table_name)={0} and upper(constraint_name)={1};", this.Hq(tableName.ToUpper()), this.Hq(constraintName.ToUpper()));
                        // A second connection is needed because the shared one is busy with the
                        // open constraint reader; an Npgsql connection runs one reader at a time.
                        using (var connection2 = new NpgsqlConnection(this.ConnectionString()))
                        {
                            connection2.Open();
                            using (var command2 = new NpgsqlCommand(columnsQuery, connection2))
                            {
                                command2.CommandType = CommandType.Text;
                                var reader2 = command2.ExecuteReader();
                                if (reader2.HasRows)
                                {
                                    while (reader2.Read())
                                    {
                                        constraintInfo.ColumnNames.Add(reader2.GetString(0));
                                    }
                                }
                            }
                        }

                        // For check constraints the clause text is fetched too. If several rows
                        // match the name, the last one read wins.
                        if (constraintInfo.Type == ConstraintInfo.ConstraintType.Check)
                        {
                            var constraintQuery2 = string.Format("select check_clause from information_schema.check_constraints where upper(constraint_name)={0};", this.Hq(constraintName.ToUpper()));

                            using (var connection2 = new NpgsqlConnection(this.ConnectionString()))
                            {
                                connection2.Open();
                                using (var command2 = new NpgsqlCommand(constraintQuery2, connection2))
                                {
                                    command2.CommandType = CommandType.Text;
                                    var reader2 = command2.ExecuteReader();
                                    if (reader2.HasRows)
                                    {
                                        while (reader2.Read())
                                        {
                                            constraintInfo.Constraint = reader2.GetString(0);
                                        }
                                    }
                                }
                            }
                        }
                        retval.ConstraintInfos.Add(constraintInfo);
                    }

                    return retval;
                }
            }
            finally
            {
                this.CloseConnection();
            }
        }

        /// <summary>
        /// Holt die GrÃ¶ÃŸe der benannten Tabelle.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        /// <returns>DateigrÃ¶ÃŸe</returns>
        public string GetTableSize(string tableName, string schema = "")
        {
            // The quoted schema-qualified name is passed as a text literal, which
            // pg_total_relation_size resolves as a relation name. The size covers the table
            // together with its indexes and TOAST data.
            var query = $"SELECT pg_size_pretty(pg_total_relation_size({this.Hq(this.HandleTableName(schema, tableName))}));";
            return $"{this.ExecuteScalar(query)} KB";
        }

        /// <summary>
        /// Handled den SchemaParameter bezÃ¼glich null und ersetzt bei Bedarf mit Standardschema
        /// </summary>
        public string GetSchema(string schema)
        {
            // Null or empty input falls back to DefaultSchema(), which in turn falls back to
            // "public".
            if (schema.IsNotEmpty())
            {
                return schema;
            }

            return this.DefaultSchema();
        }

        /// <summary>
        /// Handled die Hochkommasetzung fÃ¼r eine Abfrage
        /// </summary>
        public string Hq(string value)
        {
            // Doubles embedded single quotes, then wraps the value in single quotes: O'Brien
            // becomes 'O''Brien'.
            return value.Replace("'", "''").Quote("'", "'");
        }

        /// <summary>
        /// Handled die Datumssetzung fÃ¼r eine Abfrage.
        /// </summary>
        public string HandleDate(string value)
        {
            // Wraps the value in single quotes without escaping any quote inside it.
            return value.Quote("'", "'");
        }

        /// <summary>
        /// Handled die Hochkommasetzung bei Tabellennamen.
        /// </summary>
        public string HandleTableName(string tableName)
        {
            // Qualifies the name with the default schema.
            return this.HandleNames(this.GetSchema(""), tableName);
        }

        /// <summary>
        /// Handled die Hochkommasetzung bei Tabellennamen.
        /// </summary>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        /// <param name="tableName">Der Tabellenname</param>
        public string HandleTableName(string schema, string tableName)
        {
            // The schema goes through GetSchema, so an empty schema becomes the default: ("",
            // "roads") gives "public"."roads".
            return this.HandleNames(this.GetSchema(schema), tableName);
        }

        /// <summary>
        /// Handled die Hochkommasetzung bei Spaltennamen.
        /// </summary>
        public string HandleColumnName(string columnName)
        {
            // Quotes one name as a whole; a dot inside columnName is not treated as a separator.
            return this.HandleNames(columnName);
        }

        /// <summary>
        /// Holt den DBMS-Sql-String fÃ¼r einen bestimmten Ausdruck. Die Argumente mÃ¼ssen bereits als Datenbankabfragekompatibel sein (z.B. notwendiges quoting).
        /// </summary>
        /// <param name="expression">Der Ausdruck</param>
        /// <param name="arguments">Argumente fÃ¼r  den Ausdruck</param>
        /// <returns>Datenbankabfragefertiger WKB</returns>
        public string GetExpression(IGisData.DbExpression expression, params string[] arguments)
        {
            // Arguments must already be SQL fragments (quoted names, literals or parameter names).
            // Most cases read arguments[0]; IsNull and ConvertToVarchar also read arguments[1].
            switch (expression)
            {
                case IGisData.DbExpression.Len:
                    return $@"LENGTH(({arguments[0]})::text)";

                case IGisData.DbExpression.Year:
                case IGisData.DbExpression.Month:
                case IGisData.DbExpression.Day:
                    // The enum name becomes the EXTRACT field, for example EXTRACT(Year FROM "d").
                    return $@"EXTRACT({expression} FROM {arguments[0]})";
                case IGisData.DbExpression.IsNull:
                    return $@"CASE WHEN {arguments[0]} IS NULL THEN {arguments[1]} ELSE {arguments[0]} END";
                case IGisData.DbExpression.ConvertToDate:
                    return $@"({arguments[0]})::date";
                case IGisData.DbExpression.ConvertToXml:
                    return $@"({arguments[0]})::xml";
                case IGisData.DbExpression.ConvertToInt:
                    return $@"({arguments[0]})::int";
                case IGisData.DbExpression.ConvertToVarchar:
                    // An empty length selects an unbounded text cast; otherwise ("name", "20")
                    // gives ("name")::varchar(20).
                    if (arguments[1].IsEmpty())
                    {
                        return $@" ({arguments[0]})::text";
                    }

                    return $@"({arguments[0]})::varchar({arguments[1]})";
                case IGisData.DbExpression.ConvertToGeom:
                    // Unlike the other cases, this one adds single quotes itself, so the argument
                    // must be raw text without quotes.
                    return $@"('{arguments[0]}')::geometry";
                case IGisData.DbExpression.ConvertWktToGeom:
                    // An optional second argument becomes the SRID: (@p…, 4326) gives
                    // ST_GeomFromText(@p…, 4326).
                    var sridSql = arguments.Length > 1 ? $", {arguments[1]}" : "";
                    return $@"ST_GeomFromText({arguments[0]}{sridSql})";
                case IGisData.DbExpression.ConvertGeomToWkt:
                    return $@"ST_AsText({arguments[0]})";
                case IGisData.DbExpression.Concat:
                    return arguments.Join(" || ");
                case IGisData.DbExpression.BoolTrue:
                    return "True";
                case IGisData.DbExpression.BoolFalse:
                    return "False";
                default:
                    // Any other expression uses its enum name as a one-argument function name.
                    return $@"{expression}({arguments[0]})";
            }
        }

        /// <summary>
        /// Handled die Hochkommasetzung bei SchemaQualifiedName.
        /// </summary>
        /// <param name="name">Der Name</param>
        /// <param name="schema">Das Schema</param>
        public string HandleSchemaQualifiedName(string schema, string name)
        {
            // Same quoting as HandleTableName, used for objects such as indexes and functions that
            // live in a schema.
            return this.HandleNames(this.GetSchema(schema), name);
        }

        /// <summary>
        /// Handled die Hochkommasetzung bei Namenslisten.
        /// </summary>
        /// <param name="values">Die Liste von Namen</param>
        public string HandleNames(params string[] values)
        {
            // Drops empty parts, double-quotes each remaining one and joins with dots: ("public",
            // "roads") gives "public"."roads", and ("", "roads") gives "roads".
            return values.Where(v => v.IsNotEmpty()).Select(v => v.Quote("\"", "\"")).ToList().Join(".");
        }

        /// <summary>
        /// Erstellt einen SQL-Ausdruck anhand des SpaltenÂ­typs fÃ¼r eine Datenbankabfrage.
        /// </summary>
        /// <param name="tableName">Der Tabellenname</param>
        /// <param name="colName">Der Spaltennamen</param>
        /// <param name="val">Der Wert</param>
        /// <returns>Die Datenbankabfrage</returns>
        public string CreateSqlValue(string tableName, string colName, string val)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Ermittelt anhand des Tabellennamen den Schemanamen aus dem <see cref="DbSettings"/>.Schema.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <returns>Der Schemaname</returns>
        public string GetSchemaName(string tableName)
        {
            // tableName is not consulted; the result is always the default schema.
            return this.GetSchema("");
        }

        /// <summary>
        /// Ermittelt das Schema der angegebenen Tabelle.
        /// </summary>
        /// <param name="tableName">Der Tabellenname</param>
        /// <param name="schema">Das Schema</param>
        /// <returns>Das Datatable des SchemaÂ­objektes</returns>
        public DataTable GetSchemaTable(string tableName, string schema = "")
        {
            // Only an exact empty string is replaced here; the cache key comes from
            // HandleTableName, which defaults the schema in any case.
            if (schema == "")
            {
                schema = DefaultSchema();
            }
            if (this._schemaTables.IsNull())
            {
                this._schemaTables = new Dictionary<string, DataTable>();
            }

            string tableNameFull = this.HandleTableName(schema, tableName);
            if (!this._schemaTables.ContainsKey(tableNameFull))
            {
                this.SetConnection();
                try
                {
                    this.OpenConnection();
                    // Runs a select of every column but reads no rows; the reader is only needed
                    // for its column metadata.
                    using (var command = new NpgsqlCommand($"select * From {tableNameFull}", this.Connection))
                    {
                        command.CommandType = CommandType.Text;
                        // The schema table is taken from the reader while the connection is still
                        // open; the reader is then disposed, freeing the connection.
                        using (var reader = command.ExecuteReader())
                        {
                            var tbl = reader.GetSchemaTable();
                            this._schemaTables.Add(tableNameFull, tbl);
                        }
                    }
                }
                finally
                {
                    this.CloseConnection();
                }
            }

            // Returns the cached table; the same instance is handed out on every call for that
            // name.
            return this._schemaTables[tableNameFull];
        }
        #endregion

        #region GetList

        private static object GetWktParameterValue(object value)
        {
            // Turns null or DBNull into DBNull, and anything else into its string form.
            return value == null || value == DBNull.Value ? (object)DBNull.Value : value.ToString();
        }

        /// <summary>
        /// Describes one generated parameter: DataTable column, generated name, Npgsql type and
        /// size. IsGeom drives the WKT conversion in UpdateDataTableGeom.
        /// </summary>
        private class ParameterInfo
        {
            public string ColumnName { get; set; }
            public string ParameterName { get; set; }
            public int Size { get; set; }
            public NpgsqlDbType ParameterType { get; set; }
            public bool IsGeom => this.ParameterType == NpgsqlDbType.Geometry;
        }

        /// <summary>
        /// Holt die Werte der ersten Tabellenspalte
        /// </summary>
        /// <param name="query">Die Abfrage</param>
        public List<string> GetList(string query)
        {
            // Text-command shortcut with no parameters.
            return this.GetList(query, CommandType.Text, null);
        }

        /// <summary>
        /// Holt die Werte der ersten Tabellenspalte
        /// </summary>
        /// <param name="cmdText">Die Abfrage</param>
        /// <param name="cmdTyp">Der Abfragetyp</param>
        /// <param name="params">Parameter der Abfrage</param>
        public List<string> GetList(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            // Collects the first column of every row as a string and skips database nulls. The
            // list is built eagerly, so the connection is released before the method returns.
            var retVal = new List<string>();
            try
            {
                this.OpenConnection();
                using (var command = new NpgsqlCommand(cmdText, this.Connection))
                {
                    command.CommandType = cmdTyp;
                    // Binds the open transaction, if any, so the read sees uncommitted changes
                    // made inside it.
                    command.Transaction = this._transaction;
                    if (@params.IsNotNull())
                    {
                        command.Parameters.AddRange(@params.Select(param => new NpgsqlParameter(param.Name, param.Value)).ToArray());
                    }

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                retVal.Add(reader[0].ToString());
                            }
                        }
                    }
                }
            }
            finally
            {
                this.CloseConnection();
            }

            return retVal;
        }
        #endregion

        #region GetEnumerable

        /// <summary>
        /// Erstellt einen Enemerable anhand einer Abfrage.
        /// </summary>
        /// <param name="query">Die Abfrage</param>
        /// <returns>Der Enumerable</returns>
        public IEnumerable<object> GetEnumerable(string query)
        {
            // Re-yields the rows from the full overload, so the query still runs only once the
            // caller enumerates.
            foreach (var row in this.GetEnumerable(query, CommandType.Text, null))
            {
                yield return row;
            }
        }

        /// <summary>
        /// Erstellt einen Enemerable anhand einer Abfrage.
        /// </summary>
        /// <param name="cmdText">Die Abfrage</param>
        /// <param name="cmdTyp">Der Abfragetyp</param>
        /// <param name="params">Parameter der Abfrage</param>
        public IEnumerable<object> GetEnumerable(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            // Lazy counterpart of GetList: first-column values are yielded as raw objects with
            // nulls skipped, and the connection stays open until enumeration finishes or is
            // disposed.
            try
            {
                this.OpenConnection();
                using (var command = new NpgsqlCommand(cmdText, this.Connection))
                {
                    command.CommandType = cmdTyp;
                    command.Transaction = this._transaction;
                    if (@params.IsNotNull())
                    {
                        command.Parameters.AddRange(@params.Select(param => new NpgsqlParameter(param.Name, param.Value)).ToArray());
                    }

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (reader.IsDBNull(0))
                            {
                                continue;
                            }

                            yield return reader[0];
                        }
                    }
                }
            }
            finally
            {
                this.CloseConnection();
            }
        }
        #endregion

        //Query
        #region ExecuteScalar
        /// <summary>
        /// FÃ¼hrt die Abfrage aus und gibt den Wert der ersten Ergebnistabellen Spalte zurÃ¼ck.
        /// </summary>
        /// <param name="query">Die Abfrage</param>
        public object ExecuteScalar(string query)
        {
            // Text command, no explicit timeout, no parameters; Timeout is used if set.
            return this.ExecuteScalar(query, CommandType.Text, null);
        }

        /// <summary>
        /// FÃ¼hrt die Abfrage aus und gibt den Wert der ersten Ergebnistabellen Spalte zurÃ¼ck.
        /// </summary>
        /// <param name="query">Die Abfrage</param>
        /// <param name="timeoutVal">Timeout-Wert in Millisekunden in dem eine Aktion maximal dauern darf</param>
        public object ExecuteScalar(string query, int timeoutVal)
        {
            // The value is assigned to CommandTimeout, which ADO.NET measures in seconds.
            return this.ExecuteScalar(query, CommandType.Text, timeoutVal, null);
        }

        /// <summary>
        /// FÃ¼hrt die Abfrage aus und gibt den Wert der ersten Ergebnistabellen Spalte zurÃ¼ck.
        /// </summary>
        /// <param name="cmdText">Die Abfrage</param>
        /// <param name="cmdTyp">Abfragetyp</param>
        /// <param name="params">Parameter</param>
        public object ExecuteScalar(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            return this.ExecuteScalar(cmdText, cmdTyp, null, @params);
        }

        /// <summary>
        /// FÃ¼hrt die Abfrage aus und gibt den Wert der ersten Ergebnistabellen Spalte zurÃ¼ck.
        /// </summary>
        /// <param name="cmdText">Die Abfrage</param>
        /// <param name="cmdTyp">Der Abfragetyp</param>
        /// <param name="timeout">Timeout-Wert in Millisekunden in dem eine Aktion maximal dauern darf</param>
        /// <param name="params">Parameter der Abfrage</param>
        public object ExecuteScalar(string cmdText, CommandType cmdTyp, int? timeout, List<IDatabase.DataParameter> @params)
        {
            // Timeout precedence: the explicit argument, then the Timeout property, then the
            // provider default. Any failure is rethrown with the SQL text appended to the message
            // and the original exception kept as inner exception.
            try
            {
                this.SetConnection();
                try
                {
                    this.OpenConnection();
                    using (var command = new NpgsqlCommand(cmdText, this.Connection))
                    {
                        command.CommandType = cmdTyp;
                        if (timeout.HasValue)
                        {
                            command.CommandTimeout = timeout.Value;
                        }
                        else if (this.Timeout.HasValue)
                        {
                            command.CommandTimeout = this.Timeout.Value;
                        }

                        if (@params != null)
                        {
                            foreach (var param in @params)
                            {
                                var npgParam = new NpgsqlParameter(param.Name, param.Value);
                                command.Parameters.Add(npgParam);
                            }
                        }

                        // ExecuteScalar returns the first column of the first row, or null when
                        // there are no rows. DropIndex and RelationShipExists rely on that null.
                        return command.ExecuteScalar();
                    }
                }
                finally
                {
                    this.CloseConnection();
                }
            }

            catch (Exception ex)
            {
                throw new Exception(ex.Message + Environment.NewLine + cmdText, ex);
            }
        }
        #endregion

        #region ExecuteNonQuery
        /// <summary>
        /// FÃ¼hrt die Abfrage aus und gibt die Anzahl der betroffenen DatensÃ¤tze zurÃ¼ck.
        /// </summary>
        /// <param name="query">Die Abfrage</param>
        public int ExecuteNonQuery(string query)
        {
            // Text command with no timeout and no parameters.
            return this.ExecuteNonQuery(query, CommandType.Text, null, null);
        }

        /// <summary>
        /// FÃ¼hrt die Abfrage aus und gibt die Anzahl der betroffenen DatensÃ¤tze zurÃ¼ck.
        /// </summary>
        /// <param name="cmdText">Die Abfrage</param>
        /// <param name="cmdTyp">Der Abfragetyp</param>
        /// <param name="params">Parameter der Abfrage</param>
        public int ExecuteNonQuery(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
        {
            return this.ExecuteNonQuery(cmdText, cmdTyp, null, @params);
        }

        /// <summary>
        /// FÃ¼hrt die Abfrage aus und gibt die Anzahl der betroffenen DatensÃ¤tze zurÃ¼ck.
        /// </summary>
        /// <param name="cmdText">Die Abfrage</param>
        /// <param name="cmdTyp">Der Abfragetyp</param>
        /// <param name="timeout">Timeout-Wert in Millisekunden in dem eine Aktion maximal dauern darf</param>
        /// <param name="params">Parameter der Abfrage</param>
        public int ExecuteNonQuery(string cmdText, CommandType cmdTyp, int? timeout, List<IDatabase.DataParameter> @params)
        {
            // Same structure as the scalar overload: timeout precedence, parameter copying, and
            // wrapping of errors with the SQL text.
            try
            {
                this.SetConnection();
                try
                {
                    this.OpenConnection();
                    using (var command = new NpgsqlCommand(cmdText, this.Connection))
                    {
                        command.CommandType = cmdTyp;
                        if (timeout.HasValue)
                        {
                            command.CommandTimeout = timeout.Value;
                        }
                        else if (this.Timeout.HasValue)
                        {
                            command.CommandTimeout = this.Timeout.Value;
                        }

                        if (@params != null)
                        {
                            foreach (var param in @params)
                            {
                                command.Parameters.Add(new NpgsqlParameter(param.Name, param.Value));
                            }
                        }

                        // Returns the affected-row count reported by Npgsql.
                        return command.ExecuteNonQuery();
                    }
                }
                finally
                {
                    this.CloseConnection();
                }
            }

            catch (Exception ex)
            {
                throw new Exception(ex.Message + Environment.NewLine + cmdText, ex);
            }
        }
        #endregion

        /// <summary>
        /// Kann das DataSet schreiben.
        /// </summary>
        /// <param name="ds">Der DataSet</param>
        public bool UpdateDataSet(DataSet ds)
        {
            throw new NotSupportedException();
        }

        #region Befehle

        /// <summary>
        /// Translates the default functions newID() to uuid_generate_v4() and getDate() to
        /// CURRENT_DATE, and returns the result with a leading " DEFAULT ". A null or empty default
        /// yields an empty string, for example getDate() gives " DEFAULT CURRENT_DATE".
        /// </summary>
        private string GetDefaultValue(IColumnInfo columnInfo)
        {
            var val = columnInfo.DefaultValue;

            switch (val)
            {
                case "newID()":
                    val = @"uuid_generate_v4()";
                    break;
                case "getDate()":
                    val = "CURRENT_DATE";
                    break;
                default:
                    val = columnInfo.DefaultValue;
                    break;
            }

            return !string.IsNullOrEmpty(columnInfo.DefaultValue) ? $" DEFAULT {val}" : "";
        }

        /// <summary>
        /// Builds one column definition for CREATE TABLE or ADD COLUMN. A missing name or type
        /// yields an empty string. Example with Add, AutoValue and AllowNull false: "id" serial
        /// NOT NULL.
        /// </summary>
        private string GetColumnCommand(IColumnInfo columnInfo, CommandAction action)
        {
            if (string.IsNullOrEmpty(columnInfo?.ColumnName) || string.IsNullOrEmpty(columnInfo.DataTypeFullName))
            {
                return "";
            }
            var command = new StringBuilder();
            command.AppendFormat("{0} ", this.HandleColumnName(columnInfo.ColumnName));
            if (action == CommandAction.Alter)
            {
                command.Append("TYPE ");
            }

            // Auto-value columns become serial, which creates and attaches a sequence; other
            // columns get the SQL type mapped from the .NET type name, size and decimal places.
            command.Append(!columnInfo.AutoValue ? this.GetColumnType(columnInfo.DataTypeFullName, columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces) : "serial ");

            if (action == CommandAction.Add)
            {
                if (!columnInfo.AllowNull)
                {
                    command.Append(@" NOT NULL");
                }
            }

            var defaultValue = this.GetDefaultValue(columnInfo);
            if (defaultValue.IsNotEmpty())
            {
                if (action == CommandAction.Alter)
                {
                    command.Append("SET DEFAULT ");
                }

                command.Append(defaultValue);
            }

            return command.ToString();
        }

        /// <summary>
        /// Returns ALTER COLUMN clauses that AlterColumn runs one statement at a time, so their
        /// order is the order of execution. An empty list means the column info lacked a name or a
        /// type.
        /// </summary>
        private List<string> GetAlterColumnCommands(string tableName, IColumnInfo columnInfo, string schema = "")
        {
            var retval = new List<string>();

            if (string.IsNullOrEmpty(columnInfo?.ColumnName) || string.IsNullOrEmpty(columnInfo.DataTypeFullName))
            {
                return retval;
            }



            if (columnInfo.AutoValue)
            {
                // The sequence name follows the pattern table_column_seq, for example
                // roads_id_seq. Its existence is checked in pg_class across all schemas.
                var sequenceName = $"{tableName}_{columnInfo.ColumnName}_seq";
                var existsSequence =
                    (bool)
                    this.ExecuteScalar(
                        $"SELECT EXISTS (SELECT * FROM pg_class c WHERE c.relkind = 'S' AND upper(relname) = {this.Hq(sequenceName.ToUpper())})");



                // When the sequence is missing, it is created and advanced to the column's current
                // maximum so new values do not collide. Only SET DEFAULT nextval is returned, so
                // the type, null and default clauses are not applied in that call.
                if (!existsSequence)
                {
                    this.ExecuteScalar($"CREATE SEQUENCE {sequenceName};");
                    this.ExecuteScalar(
                        $"SELECT setval('{sequenceName}', (SELECT max({this.HandleColumnName(columnInfo.ColumnName)}) FROM {this.HandleTableName(schema, tableName)}))");

                    retval.Add($"SET DEFAULT nextval('{sequenceName}'::regclass);");
                    return retval;
                }
            }

            if (columnInfo.DataTypeFullName == typeof(Guid).FullName)
            {
                // Converting to UUID uses uuid_generate_v4() as the USING expression, so every
                // existing row receives a new random value instead of a converted one.
                retval.Add("SET DATA TYPE UUID USING (uuid_generate_v4());");
            }
            else
            {
                retval.Add($"SET DATA TYPE {this.GetColumnType(columnInfo.DataTypeFullName, columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces)}");
            }
            if (!columnInfo.AllowNull)
            {
                retval.Add("SET NOT NULL");
            }
            else
            {
                retval.Add("DROP NOT NULL");
            }
            // GetDefaultValue already starts with " DEFAULT ", so the clause reads SET  DEFAULT
            // value.
            var defaultValue = this.GetDefaultValue(columnInfo);
            if (defaultValue.IsNotEmpty())
            {
                retval.Add($"SET {defaultValue}");
            }

            return retval;
        }

        private string GetColumnType(string dataTypeFullName, int columnSize, int numericDecimalPlaces)
        {
            // Delegates the .NET-to-SQL type mapping to PgTableCreator, passing the column size
            // for both of its size arguments.
            return PgTableCreator.SqlGetType(dataTypeFullName, columnSize, columnSize, numericDecimalPlaces);
        }

        /// <summary>
        /// Selects the shape GetColumnCommand produces: Add for full definitions, Alter for a TYPE
        /// clause.
        /// </summary>
        private enum CommandAction
        {
            Add = 0,
            Alter = 1
        }
        #endregion

        #region Verbindungsbefehle

        /// <summary>
        /// The shared connection used by most members. It is null whenever it is not in use outside
        /// a transaction.
        /// </summary>
        private NpgsqlConnection Connection { get; set; }

        /// <summary>
        /// Erstellt eine Verbindung zur Datenbank.
        /// </summary>
        private void SetConnection()
        {
            // Creates the connection object without opening it.
            if (this.Connection == null)
            {
                this.Connection = new NpgsqlConnection(this.ConnectionString());
            }
        }

        /// <summary>
        /// Erstellt eine Verbindung zur Datenbank.
        /// </summary>
        /// <returns>Connection zur Datenbank.</returns>
        private NpgsqlConnection GetMasterConnection()
        {
            // A new connection on every call; the caller owns it and must close it.
            return new NpgsqlConnection(this.GetConnectionString(this.DbSettingsMaster));
        }

        /// <summary>
        /// SchlieÃŸt die Verbindung zur Datenbank.
        /// </summary>
        private void CloseConnection()
        {
            // While a transaction is open, the connection must stay open, because the transaction
            // belongs to it. Otherwise the connection is closed and discarded, and the next
            // OpenConnection builds a new one.
            if (this.HasTransaction || this.Connection == null)
            {
                return;
            }

            this.Connection.Close();
            this.Connection = null;
        }

        /// <summary>
        /// Ã–ffnet die Verbindung zur Datenbank.
        /// </summary>
        private void OpenConnection()
        {
            // Creates the connection if needed and opens it only when it is not already open.
            this.SetConnection();
            if (this.Connection.State != ConnectionState.Open)
            {
                this.Connection.Open();
            }
        }
        #endregion

        #region Schemabefehle

        #region Transaktionen
        /// <inheritdoc/>
        public void BeginTransaction()
        {
            // Only one transaction per instance; a second begin throws.
            if (this.HasTransaction)
            {
                throw new NotSupportedException("Das DataBase-Objekt besitzt bereits eine Transaktion!");
            }

            this.SetConnection();
            try
            {
                this.OpenConnection();
                // Once _transaction is set, the CloseConnection in the finally returns without
                // closing, so the connection stays open for the calls that follow. If
                // BeginTransaction itself throws, the field stays null and the connection is
                // closed.
                this._transaction = this.Connection.BeginTransaction();
            }
            finally
            {
                this.CloseConnection();
            }
        }

        /// <inheritdoc/>
        public void CommitTransaction()
        {
            // Without an open transaction, commit is a no-op.
            if (this._transaction.IsNull())
            {
                return;
            }

            this._transaction.Commit();
            this.CloseConnection();
            // Clearing the field ends the transaction state, so later CloseConnection calls close
            // the shared connection again.
            this._transaction = null;
        }

        /// <inheritdoc/>
        public void RollbackTransaction()
        {
            // Without an open transaction, rollback is a no-op.
            if (this._transaction.IsNull())
            {
                return;
            }

            this._transaction.Rollback();
            this.CloseConnection();
            this._transaction = null;
        }
        #endregion

        #region CreateTable

        /// <summary>
        /// Erstellt eine neue Tabelle in der DB mit den default-Spalten
        /// </summary>
        /// <param name="tabInfo">ITableInfo mit TableSchema, TableName, ColumnInfos(Spaltenname, Datentyp im .net Format, DefaultWert, GrÃ¶ÃŸe, AllowNull)</param>
        public void CreateTable(ITableInfo tabInfo)
        {
            // Each ColumnInfo becomes one definition from GetColumnCommand, joined with commas,
            // for example CREATE TABLE "public"."roads" ("id" serial  NOT NULL,"name" …).
            var temp = tabInfo.ColumnInfos.Select(c => this.GetColumnCommand(c, CommandAction.Add)).ToArray().Join(",");
            var query = $"CREATE TABLE {this.HandleTableName(tabInfo.TableSchema, tabInfo.TableName)} ({temp})";
            this.ExecuteNonQuery(query);
        }

        /// <summary>
        ///     Erstellt die Tabelle im Datenbankmanagementsystem. Spalten welche im Datatable vorhanden sind werden entsprechend ihres Datentypes
        ///     angelegt.
        /// </summary>
        /// <param name="table">Das Datatable mit den Daten welche in der DB abgelegt werden sollen</param>
        public void CreateTable(DataTable table)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        ///     Erstellt aus dem Datatable eine neue Tabelle auf der Datenbank.
        /// </summary>
        /// <param name="table">Der Datatable</param>
        /// <param name="colList">Die StringlisteÂ­der Spalten zurÃ¼ck.</param>
        public void CreateTable(DataTable table, ref List<string> colList)
        {
            throw new NotSupportedException();
        }
        #endregion

        #region DropTable
        /// <summary>
        /// LÃ¶scht die benannte Tabelle auf dem DBMS.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public void DropTable(string tableName, string schema = "")
        {

            // An empty name does nothing. IF EXISTS makes a missing table harmless, and CASCADE
            // also drops dependent objects such as views and foreign keys.
            if (tableName.IsEmpty())
            {
                return;
            }

            var query = $"DROP TABLE If EXISTS {this.HandleTableName(schema, tableName)} CASCADE ";
            this.ExecuteNonQuery(query);
        }
        #endregion

        #region Spaltenoperationen


        /// <summary>
        /// FÃ¼gt eine neue Spalte zur Tabelle hinzu.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="columnInfo">Das Spaltenmetadaten</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public void AddColumn(string tableName, IColumnInfo columnInfo, string schema = "")
        {
            // The column definition is the same one CREATE TABLE uses, including NOT NULL and
            // DEFAULT.
            var query = $"ALTER TABLE {this.HandleTableName(schema, tableName)} ADD COLUMN {this.GetColumnCommand(columnInfo, CommandAction.Add)};";
            this.ExecuteNonQuery(query);
        }

        /// <summary>
        /// LÃ¶scht die benannte Spalte der benannten Tabelle.
        /// </summary>
        /// <param name="tableName">Tabellenname</param>
        /// <param name="columnName">Spaltenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public void DropColumn(string tableName, string columnName, string schema = "")
        {
            // Both names are double-quoted, so the column name must match its stored case.
            var query = $"ALTER TABLE {this.HandleTableName(schema, tableName)} DROP COLUMN {this.HandleColumnName(columnName)};";
            this.ExecuteNonQuery(query);
        }

        /// <summary>
        /// Ã„ndert all MetadatenÂ­merkmale der benannten Spalte der benannten Tabelle.
        /// </summary>
        /// <param name="tableName">Der Tabellenname</param>
        /// <param name="columnInfo">Die Spaltenmetadaten.</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public void AlterColumn(string tableName, IColumnInfo columnInfo, string schema = "")
        {
            // Each clause from GetAlterColumnCommands is sent as its own ALTER TABLE … ALTER
            // COLUMN statement. The resolved schema is passed on so the sequence setval query
            // targets the right table.
            var query = $"ALTER TABLE {this.HandleTableName(schema, tableName)} ALTER COLUMN {this.HandleColumnName(columnInfo.ColumnName)}";
            foreach (var queryPart in this.GetAlterColumnCommands(tableName, columnInfo, this.GetSchema(schema)))
            {
                this.ExecuteNonQuery($"{query} {queryPart}");
            }
        }
        #endregion

        #region Indexeoperationen
        #region Constraints

        /// <summary>
        /// FÃ¼gt den benannten Constraint zur benannten Tabelle hinzu.
        /// </summary>
        /// <param name="tableName">Der Tabellenname</param>
        /// <param name="constraintInfo">Die Constraintinformation.</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public void AddConstraint(string tableName, ConstraintInfo constraintInfo, string schema = "")
        {
            // A primary key becomes PRIMARY KEY("a", "b"). A check is appended verbatim after
            // CHECK and must carry its own parentheses. Any other type leaves the constraint text
            // empty. The constraint name is inserted unquoted.
            var constraint = "";
            switch (constraintInfo.Type)
            {
                case ConstraintInfo.ConstraintType.PrimaryKey:
                    var colsQuoted = constraintInfo.ColumnNames.Select(c => this.HandleColumnName(c)).ToList()
                        .Join(", ");
                    constraint = $" PRIMARY KEY({colsQuoted})";
                    break;
                case ConstraintInfo.ConstraintType.Check:
                    constraint = $" CHECK {constraintInfo.Constraint}";
                    break;
            }

            var query =
                $"ALTER TABLE {this.HandleTableName(schema, tableName)} ADD CONSTRAINT {constraintInfo.Name} {constraint};";
            this.ExecuteNonQuery(query);
        }
        #endregion

        #region Indizies

        /// <summary>
        /// Liefert alle Indexschemadaten der benannten Tabelle.
        /// </summary>
        /// <param name="tableName">Der Tabellenname</param>
        /// <param name="schema">Das Schema in dem die Tabelle liegt</param>
        public List<string> GetPrimaryKeyColumnNames(string tableName, string schema = "")
        {
            // Resolves the table through a regclass cast of the quoted schema-qualified name and
            // returns the attribute names of its primary-key index. A table that cannot be
            // resolved makes the cast, and so the call, fail.
            var query = "SELECT " +
                            " a.attname, " +
                            " format_type(a.atttypid, a.atttypmod) AS data_type " +
                        "FROM " +
                            " pg_index i " +
                        "JOIN " +
                            " pg_attribute a ON a.attrelid = i.indrelid" +
                            $" AND a.attnum = ANY(i.indkey) WHERE i.indrelid = {this.Hq(this.HandleTableName(schema, tableName))}::regclass AND i.indisprimary;";
            return this.GetList(query);
        }
        /// <summary>
        /// Liefert alle Indexschemadaten der benannten Tabelle.
        /// </summary>
        /// <param name="idxInfo">Die IndexInfo.</param>
        public List<string> GetPrimaryKeyColumnNames(IIndexInfo idxInfo)
        {
            // Returns null for incomplete index info. Only TableName is passed on, so the lookup
            // always uses the default schema.
            return (idxInfo.IsNull() || idxInfo.ColumnInfos.Count == 0 ||
                    string.IsNullOrEmpty(idxInfo.IndexName) || string.IsNullOrEmpty(idxInfo.TableName))
                ? null
                : this.GetPrimaryKeyColumnNames(idxInfo.TableName);
        }

        /// <summary>
        /// PrÃ¼ft ob IndexInfos in der Datenbank vorhanden ist. Indexschemadaten des IIndexInfos-Objekt mÃ¼ssen gesetzt sein!
        /// </summary>
        /// <param name="idxInfo">Die IndexInfos.</param>
        /// <returns>
        /// Wenn IndexInfos vorhanden ist, so True wird zurÃ¼ck gegeben, andernfalls False.
        /// </returns>
        public bool IndexExists(IIndexInfo idxInfo)
        {
            // Incomplete info yields false. Otherwise it checks for an index with that name on an
            // ordinary table (relkind r) of that name, case-insensitively and in any schema.
            return (idxInfo.IsNull() || idxInfo.ColumnInfos.Count == 0 ||
                    string.IsNullOrEmpty(idxInfo.IndexName) || string.IsNullOrEmpty(idxInfo.TableName))
                ? false
                : (bool)this.ExecuteScalar(
                    $"SELECT EXISTS (SELECT * FROM pg_class t, pg_class i, pg_index ix WHERE t.oid = ix.indrelid AND i.oid = ix.indexrelid AND t.relkind = 'r' AND upper(i.relname) = {this.Hq(idxInfo.IndexName.ToUpper())} AND upper(t.relname) = {this.Hq(idxInfo.TableName.ToUpper())})");
        }

        /// <summary>
        /// Erstellt die angegebenen Indizies.
        /// </summary>
        /// <param name="idxInfo">Die IndexInfos.</param>
        public void CreateIndex(IIndexInfo idxInfo)
        {
            // Spatial indexes additionally require Bounds to be set. Incomplete info returns
            // without doing anything.
            if (idxInfo.IsNull() || idxInfo.ColumnInfos.IsNull() || idxInfo.ColumnInfos.Count == 0 || string.IsNullOrEmpty(idxInfo.IndexName) ||
                string.IsNullOrEmpty(idxInfo.TableName) || (idxInfo.Spatial && idxInfo.Bounds.IsNull()))
            {
                return;
            }

            // Any existing index or constraint of that name is removed first, so a call recreates
            // it from scratch.
            this.DropIndex(idxInfo);

            string query;
            if (idxInfo.Spatial)
            {
                // A spatial index is a GIST index on the first listed column only.
                query = $"CREATE INDEX {this.HandleNames((idxInfo.IndexName))} ON {this.HandleTableName(idxInfo.TableSchema, idxInfo.TableName)} USING GIST ({this.HandleColumnName(idxInfo.ColumnInfos.First().ColumnName)})";
            }
            else if (idxInfo.PrimaryKey)
            {
                query = $@"ALTER TABLE {
                        this.HandleTableName(idxInfo.TableSchema, idxInfo.TableName)
                    } ADD CONSTRAINT {
                        this.HandleNames(idxInfo.IndexName)
                    } PRIMARY KEY ({
                        idxInfo.ColumnInfos.Select(c =>
                            this.HandleColumnName(c.ColumnName)).ToList().Join(", ")
                    })";
            }
            else
            {
                // Every column is indexed ascending. Example: CREATE UNIQUE INDEX "ix_ab" ON
                // "public"."t" ("a" ASC, "b" ASC).
                var colsQuoted = idxInfo.ColumnInfos.Select(ci => $"{this.HandleColumnName(ci.ColumnName)} ASC").ToList();

                query = string.Format("CREATE {0} INDEX {1} ON {2} ({3})", (!idxInfo.Unique ? "" : "UNIQUE"),
                    this.HandleNames(idxInfo.IndexName),
                    this.HandleTableName(idxInfo.TableSchema, idxInfo.TableName), colsQuoted.Join(", "));
            }

            this.ExecuteNonQuery(query);
        }

        /// <summary>
        /// LÃ¶scht die angegebenen Indizies.
        /// </summary>
        /// <param name="idxInfo">Die IndexInfos.</param>
        public void DropIndex(IIndexInfo idxInfo)
        {
            if (idxInfo.IsNull() || idxInfo.ColumnInfos.Count == 0 || string.IsNullOrEmpty(idxInfo.IndexName) ||
                string.IsNullOrEmpty(idxInfo.TableName))
            {
                return;
            }

            var query = string.Empty;
            if (idxInfo.PrimaryKey)
            {
                // A primary key is a constraint rather than a plain index. Its existence is
                // checked through pg_constraint on the table's oid in the resolved schema, and
                // ExecuteScalar returns null when no row matches.
                var tableOid =
                    $"SELECT pg_class.oid FROM pg_class JOIN pg_catalog.pg_namespace ON relnamespace = pg_catalog.pg_namespace.oid WHERE upper(relname) = {this.Hq(idxInfo.TableName.ToUpper())} And upper(nspname)= {this.Hq(this.GetSchema(idxInfo.TableSchema).ToUpper())}";
                var existsSql =
                    $"SELECT * FROM pg_constraint WHERE conrelid = ({tableOid}) AND upper(conname) = {this.Hq(idxInfo.IndexName.ToUpper())}";
                if (this.ExecuteScalar(existsSql) != null)
                {
                    query = $"ALTER TABLE {this.HandleTableName(idxInfo.TableSchema, idxInfo.TableName)} DROP CONSTRAINT {this.HandleNames(idxInfo.IndexName)} CASCADE";
                }
            }
            else if (idxInfo.Spatial)
            {
                // Index names live in the schema, so the schema-qualified name is dropped; IF
                // EXISTS makes a missing index harmless.
                query = $"DROP INDEX IF EXISTS {this.HandleSchemaQualifiedName(idxInfo.TableSchema, idxInfo.IndexName)} CASCADE";
            }
            else
            {
                query = $"DROP INDEX IF EXISTS {this.HandleSchemaQualifiedName(idxInfo.TableSchema, idxInfo.IndexName)} CASCADE";
            }

            query = string.Format(query, idxInfo.TableName, idxInfo.IndexName);
            // Stays empty when a primary-key constraint was not found, in which case nothing is
            // executed.
            if (query.IsNotEmpty())
            {
                this.ExecuteNonQuery(query);
            }
        }
        #endregion
        #endregion

        #region Datenbankoperationen

        /// <summary>
        /// Erstellt eine Datenbank auf dem SQL-Server.
        /// </summary>
        /// <param name="databaseName">Der Name der Datenbank.</param>
        public void CreateDatabase(string databaseName)
        {
            // Wraps the name in double quotes, so its case is kept as given. The two-argument
            // overload inserts both name and template verbatim.
            this.CreateDatabase("\"" + databaseName + "\"", null);
        }

        /// <summary>
        /// Erstellt eine Datenbank auf dem SQL-Server.
        /// </summary>
        /// <param name="databaseName">Der Name der Datenbank.</param>
        /// <param name="template">Das Template</param>
        public void CreateDatabase(string databaseName, string template)
        {
            // Uses the master connection: PostgreSQL does not run CREATE DATABASE inside a
            // transaction block, and the new database cannot be the one connected to.
            var connection = this.GetMasterConnection();
            try
            {
                if (connection.State != ConnectionState.Open)
                {
                    connection.Open();
                }

                string query;
                if (!string.IsNullOrEmpty(template))
                {
                    query = $"CREATE DATABASE {databaseName} TEMPLATE={template};";
                }
                else
                {
                    query = $"CREATE DATABASE {databaseName};";
                }
                using (var command = new NpgsqlCommand(query, connection))
                {
                    command.ExecuteNonQuery();
                }
            }
            finally
            {
                connection?.Close();
            }
        }
        #endregion

        #region Beziehunginformationen

        /// <summary>
        /// Erstellt die benannte Beziehung der Tabelle.
        /// </summary>
        /// <param name="relInfo">Die Beziehungmeta.</param>
        public void CreateRelationShip(IRelationShipInfo relInfo)
        {
            // Incomplete relationship info does nothing. Otherwise any existing constraint of that
            // name is dropped first, so the call recreates it.
            if (relInfo.IsNull() || relInfo.PrimaryKeyColumns.Count == 0 ||
                relInfo.ForeignKeyColumns.Count == 0 || string.IsNullOrEmpty(relInfo.ForeignKeyTableName) ||
                string.IsNullOrEmpty(relInfo.PrimaryKeyTableName))
            {
                return;
            }

            this.DropRelationShip(relInfo);
            var updateOption = "";
            var deleteOption = "";
            // Maps the relationship type to cascade options; any other type adds neither, which
            // leaves PostgreSQL's default behaviour for updates and deletes.
            switch (relInfo.RelationShipType)
            {
                case RelationShipType.AktualisierungsWeitergabe:
                    updateOption = " ON UPDATE CASCADE";
                    break;
                case RelationShipType.LoeschWeitergabe:
                    deleteOption = " ON DELETE CASCADE";
                    break;
                case RelationShipType.LoeschUndAktualisierungsWeitergabe:
                    updateOption = " ON UPDATE CASCADE";
                    deleteOption = " ON DELETE CASCADE";
                    break;
            }

            var foreignKey = relInfo.ForeignKeyColumns.Select(k => this.HandleColumnName(k)).ToList();
            var primaryKey = relInfo.PrimaryKeyColumns.Select(k => this.HandleColumnName(k)).ToList();

            // Example: ALTER TABLE "public"."orders" ADD CONSTRAINT "fk_cust" FOREIGN
            // KEY("cust_id") REFERENCES "public"."customers" ("id") ON DELETE CASCADE.
            var query = $"ALTER TABLE {this.HandleTableName(relInfo.ForeignKeyTableSchema, relInfo.ForeignKeyTableName)} ADD CONSTRAINT {this.HandleNames(relInfo.RelationShipName)} FOREIGN KEY({foreignKey.Join(", ")}) REFERENCES {this.HandleTableName(relInfo.PrimaryKeyTableSchema, relInfo.PrimaryKeyTableName)} ({primaryKey.Join(", ")}){updateOption}{deleteOption}; ";
            this.ExecuteNonQuery(query);
        }

        /// <summary>
        /// LÃ¶scht die benannte Beziehung der Tabelle.
        /// </summary>
        /// <param name="relInfo">Die Beziehungmeta.</param>
        public void DropRelationShip(IRelationShipInfo relInfo)
        {
            if (relInfo.IsNull() || relInfo.PrimaryKeyColumns.Count == 0 ||
                relInfo.ForeignKeyColumns.Count == 0 || string.IsNullOrEmpty(relInfo.ForeignKeyTableName) ||
                string.IsNullOrEmpty(relInfo.PrimaryKeyTableName))
            {
                return;
            }

            // IF EXISTS makes dropping a missing relationship harmless.
            var query = $"ALTER TABLE {this.HandleTableName(relInfo.ForeignKeyTableSchema, relInfo.ForeignKeyTableName)} DROP CONSTRAINT IF EXISTS {this.HandleNames(relInfo.RelationShipName)}";
            this.ExecuteNonQuery(query);
        }

        /// <summary>
        /// LÃ¶scht die benannten Beziehungen der Tabelle.
        /// </summary>
        /// <param name="relInfos">Die Beziehungsliste.</param>
        public void DropRelationShip(List<IRelationShipInfo> relInfos)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// PrÃ¼ft ob die benannte Beziehung der angegebenen Tabelle in der Datenbank vorhanden ist.
        /// </summary>
        /// <param name="relInfo">Die Beziehungmeta.</param>
        /// <returns>
        /// Wenn vorhanden ist True, andernfalls False
        /// </returns>
        public bool RelationShipExists(IRelationShipInfo relInfo)
        {
            // Joins the constraint catalog views for a foreign key with this name on this table,
            // compared case-insensitively and without a schema filter. ExecuteScalar yields null
            // when no row matches.
            var query =
                "SELECT tc.constraint_name, tc.table_name, kcu.column_name, ccu.table_name AS foreign_table_name, ccu.column_name AS foreign_column_name " +
                " FROM information_schema.table_constraints AS tc JOIN information_schema.key_column_usage AS kcu ON tc.constraint_name = kcu.constraint_name JOIN information_schema.constraint_column_usage AS ccu ON ccu.constraint_name = tc.constraint_name " +
                $" WHERE constraint_type = 'FOREIGN KEY' AND upper(tc.table_name) = {this.Hq(relInfo.ForeignKeyTableName.ToUpper())} AND upper(tc.constraint_name) = {this.Hq(relInfo.RelationShipName.ToUpper())} ";
            return this.ExecuteScalar(query) != null;
        }
        #endregion

        #region Triggeroperationen

        /// <summary>
        /// Erstellt den Trigger in der Datenbank.
        /// </summary>
        /// <param name="trigInfo">Die Triggerinformation.</param>
        public void CreateTrigger(ITriggerInfo trigInfo)
        {
            // Incomplete trigger info does nothing. The existing trigger is dropped before the
            // event flags are checked, so info without Insert, Update or Delete only removes the
            // trigger.
            if (trigInfo.IsNull() || trigInfo.TriggerName.IsEmpty() || trigInfo.TableName.IsEmpty() || trigInfo.TriggerFunction.IsEmpty())
            {
                return;
            }

            this.DropTrigger(trigInfo);

            // Triggers are always created as AFTER triggers.
            var iotype = "AFTER";
            var cmdTypes = new List<string>();
            if ((trigInfo.TriggerType & TriggerType.Insert) == TriggerType.Insert)
            {
                cmdTypes.Add("INSERT");
            }

            if ((trigInfo.TriggerType & TriggerType.Update) == TriggerType.Update)
            {
                cmdTypes.Add("UPDATE");
            }

            if ((trigInfo.TriggerType & TriggerType.Delete) == TriggerType.Delete)
            {
                cmdTypes.Add("DELETE");
            }

            if (cmdTypes.Count == 0)
            {
                return;
            }

            // Flags Insert and Update give AFTER INSERT OR UPDATE. TriggerFunction is appended
            // verbatim and must hold the rest of the statement, such as FOR EACH ROW EXECUTE
            // PROCEDURE f().
            var query =
                $"CREATE TRIGGER {this.HandleNames(trigInfo.TriggerName)} {iotype} {cmdTypes.Join(" OR ")} ON {this.HandleTableName(trigInfo.SchemaName, trigInfo.TableName)} {trigInfo.TriggerFunction}";
            this.ExecuteNonQuery(query);
        }

        /// <summary>
        /// LÃ¶scht den Triggers der benannten Tabelle.
        /// </summary>
        /// <param name="trigInfo">Die Triggerinformation.</param>
        public void DropTrigger(ITriggerInfo trigInfo)
        {
            if (trigInfo.IsNull() || trigInfo.TriggerName.IsEmpty())
            {
                return;
            }

            // IF EXISTS and CASCADE make a missing trigger harmless and remove dependents.
            var query = $"DROP TRIGGER IF EXISTS {this.HandleNames(trigInfo.TriggerName)} ON {this.HandleTableName(trigInfo.SchemaName, trigInfo.TableName)} CASCADE";
            this.ExecuteNonQuery(query);
        }
        #endregion

        #region Sichtoperationen


        /// <summary>
        /// Erstellt die benannte Sicht in der Datenbank.
        /// </summary>
        /// <param name="viewInfo">Die Sichtencodierer.</param>
        public void CreateView(IViewInfo viewInfo)
        {
            // Recreates the view. With AutoColumns set, it also adds INSTEAD rules so updates,
            // inserts and deletes on the view are redirected to the base table named by
            // AutoColumnsTableName.
            if (viewInfo.ViewName.IsEmpty() || viewInfo.ViewSql.IsEmpty())
            {
                return;
            }

            this.DropView(viewInfo);

            var query = $"CREATE VIEW {this.HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName)} AS {viewInfo.ViewSql}";
            this.ExecuteNonQuery(query);

            if (!viewInfo.AutoColumns)
            {
                return;
            }

            var columns = this.GetColumnList(viewInfo.AutoColumnsTableName, viewInfo.AutoColumnsSchema);
            var primaryKeys = this.GetPrimaryKeyColumnNames(viewInfo.AutoColumnsTableName, viewInfo.AutoColumnsSchema);
            // Without a primary key on the base table, its last column is treated as the key for
            // the rule WHERE clauses. Example: columns id, name, geom make "geom" the key.
            if (primaryKeys.Count == 0)
            {
                columns = columns.Select(c => this.HandleColumnName(c)).ToList();
                var key = columns.LastOrDefault();
                if (key.IsNotNull())
                {
                    columns.Remove(key);
                    primaryKeys.Add(key);
                }
            }
            else
            {
                // Key columns are removed while names are still unquoted, so both lists must be
                // compared before quoting.
                columns = columns.Where(c => !primaryKeys.Contains(c)).Select(c => this.HandleColumnName(c)).ToList();
                primaryKeys = primaryKeys.Select(pk => this.HandleColumnName(pk)).ToList();
            }

            // Example: "name" = NEW."name", "geom" = NEW."geom" as SET and "id" = NEW."id" as
            // WHERE. Rule names are the view name plus _UPDATE, _INSERT or _DELETE and are not
            // quoted.
            var setStatement = columns.Select(col => $"{col} = NEW.{col}").ToList().Join(", ");
            var whereStatement = primaryKeys.Select(col => $"{col} = NEW.{col}").ToList().Join(" AND ");
            var queryUpdate = $"CREATE RULE {viewInfo.ViewName}_UPDATE AS ON UPDATE TO {this.HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName)} DO INSTEAD UPDATE {this.HandleTableName(viewInfo.AutoColumnsSchema, viewInfo.AutoColumnsTableName)} SET {setStatement} WHERE {whereStatement}";
            this.ExecuteNonQuery(queryUpdate);

            // Insert lists value columns first, then keys; Union of strings also removes duplicate
            // names.
            var columnsInsert = columns.Union(primaryKeys).Select(col => $"{col}").ToList().Join(", ");
            var valuesInsert = columns.Union(primaryKeys).Select(col => $"NEW.{col}").ToList().Join(", ");
            var queryInsert =
                $"CREATE RULE {viewInfo.ViewName}_INSERT AS ON INSERT TO {this.HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName)} DO INSTEAD INSERT INTO {this.HandleTableName(viewInfo.AutoColumnsSchema, viewInfo.AutoColumnsTableName)} ({columnsInsert}) VALUES ({valuesInsert})";
            this.ExecuteNonQuery(queryInsert);

            // Delete rules match the row being removed through OLD values.
            var whereStatementDelete = primaryKeys.Select(col => $"{col} = OLD.{col}").ToList().Join(" AND ");
            var queryDelete = $"CREATE RULE {viewInfo.ViewName}_DELETE AS ON DELETE TO {this.HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName)} DO INSTEAD DELETE FROM {this.HandleTableName(viewInfo.AutoColumnsSchema, viewInfo.AutoColumnsTableName)} WHERE {whereStatementDelete}";
            this.ExecuteNonQuery(queryDelete);
        }

        /// <summary>
        /// LÃ¶scht die benannte Sicht in der Datenbank.
        /// </summary>
        /// <param name="viewInfo">Die Sichtencodierer.</param>
        public void DropView(IViewInfo viewInfo)
        {
            // An empty view name does nothing. CASCADE also removes the rules added by CreateView
            // and any dependent views.
            if (viewInfo.ViewName.IsEmpty())
            {
                return;
            }

            var query = $"DROP VIEW If EXISTS {this.HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName)} CASCADE";
            this.ExecuteNonQuery(query);
        }
        #endregion

        #region Storedpocedureoperationen
        /// <summary>
        /// Erstellt eine StoredProcedure in der Datenbank.
        /// </summary>
        /// <param name="procInfo">Der Meta der StoredProcedure</param>
        public void CreateStoredProcedure(IStoredProcedureInfo procInfo)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// LÃ¶scht eine StoredProcedure in der Datenbank.
        /// </summary>
        /// <param name="procInfo">Der Meta der StoredProcedure</param>
        public void DropStoredProcedure(IStoredProcedureInfo procInfo)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Erstellt in der Funktion in der Datenbank.
        /// </summary>
        /// <param name="info">Die Funktionsinfos.</param>
        public void CreateFunction(IFunctionInfo info)
        {
            // Drops any function with that name first, then creates it. Params is wrapped in
            // parentheses if needed, so "a integer" becomes (a integer). SQL is inserted verbatim
            // after AS and must carry its own quoting, such as dollar quotes.
            if (info.IsNull() || info.Name.IsEmpty() || info.SQL.IsEmpty())
            {
                return;
            }

            this.DropFunction(info);

            var prs = info.Params.Trim();
            prs = prs.StartsWith("(") ? prs : $"({prs})";
            var query = $"CREATE OR REPLACE FUNCTION {this.HandleSchemaQualifiedName(info.Schema, info.Name)} {prs} RETURNS {info.ReturnDataTypeFullName} AS {info.SQL} {Environment.NewLine}LANGUAGE {info.Language}";
            this.ExecuteNonQuery(query);
        }

        /// <summary>
        /// LÃ¶scht die Funktion in der Datenbank.
        /// </summary>
        /// <param name="info">Die Funktionsinfos.</param>
        public void DropFunction(IFunctionInfo info)
        {
            // Requires SQL as well as the name, matching CreateFunction's guard. An empty Params
            // triggers a catalog lookup of the argument types, so the drop can name the right
            // signature.
            if (info.IsNull() || info.Name.IsEmpty() || info.SQL.IsEmpty())
            {
                return;
            }

            var prs = info.Params.Trim();
            if (prs.IsEmpty())
            {
                prs = this.GetFunctionArguments(info.Name);
            }

            prs = prs.StartsWith("(") ? prs : $"({prs})";
            var query = $"DROP FUNCTION If EXISTS {this.HandleSchemaQualifiedName(info.Schema, info.Name)} {prs} CASCADE";
            this.ExecuteNonQuery(query);
        }

        /// <summary>
        /// Holt die Argumente der Funktion mit dem benannten Namen.
        /// </summary>
        /// <param name="functionName">Der Funktionsname</param>
        /// <returns>Das Argument.</returns>
        private string GetFunctionArguments(string functionName)
        {
            // Reads proargtypes, an oidvector, as an array of unsigned oids and resolves each oid
            // to its type name with one query per oid, for example int4,text. If several functions
            // share the name, ExecuteScalar takes the first row. Any error yields an empty string,
            // which DropFunction turns into ().
            try
            {
                var query = $"SELECT proargtypes FROM pg_proc WHERE proname = {this.Hq(functionName)}";
                var oids = (uint[])this.ExecuteScalar(query);
                return oids == null || oids.Length == 0 ? string.Empty : oids.Select(num => this.ExecuteScalar($"SELECT typname FROM pg_type WHERE oid = {num}")).ToList().Join(",");
            }
            catch
            {
                return string.Empty;
            }
        }
        #endregion
        #endregion

        #region Connection-String, Factory, Timeout-Behandlung
        //ConnectionString
        /// <summary>
        /// Holt den Konfigurationsstring der angegebenen Verbindung des DBMS.
        /// </summary>
        /// <param name="dbSettings">Das DBSet.</param>
        /// <returns>Der Verbindungskonfigurationsstring.</returns>
        private string GetConnectionString(PgSettings dbSettings)
        {
            // Host, port and credentials always come from the settings. The database is set only
            // when one is given; otherwise it is left to the provider default.
            var csb = new NpgsqlConnectionStringBuilder
            {
                Host = dbSettings.Server,
                Port = dbSettings.Port,
                Username = dbSettings.UserName,
                Password = dbSettings.Password
            };
            if (!(string.IsNullOrEmpty(dbSettings.Database)))
            {
                csb.Database = dbSettings.Database;
            }

            return csb.ConnectionString;
        }
        #endregion

        #region Schema

        /// <summary>
        /// Holt das Defaultschema.
        /// </summary>
        /// <returns>Das Defaultschema.</returns>
        public string DefaultSchema()
        {
            // An empty configured schema falls back to "public".
            return !this.DbSettings.Schema.IsNotEmpty() ? DefaultSchemaName : this.DbSettings.Schema;
        }
        #endregion

        //Other
        /// <summary>
        /// Erstellt ein Tabelle aus dem Datatable mit Inhalt.
        /// </summary>
        /// <param name="dataTable">Datatable</param>
        /// <param name="tableName">Der Tabellenname</param>
        /// <returns>Wenn erfolgreich True andernfalls False</returns>
        public bool CreateTableFromDatatableWithContent(DataTable dataTable, string tableName)
        {
            // Uses the configured default schema as the target.
            return this.CreateTableFromDatatableWithContent(dataTable, tableName, this.DefaultSchema());
        }

        /// <summary>
        /// Erstellt ein Tabelle aus dem Datatable mit Inhalt.
        /// </summary>
        /// <param name="dataTable">Datatable</param>
        /// <param name="schema">Der SchemaName</param>
        /// <param name="tableName">Der Tabellenname</param>
        /// <returns>Wenn erfolgreich True andernfalls False</returns>
        public bool CreateTableFromDatatableWithContent(DataTable dataTable, string tableName, string schema)
        {
            // Creates the table through PgTableCreator on the shared connection, then loads the
            // new, empty table with its key and copies the rows in. The result reflects only
            // whether creation reported a positive count, not whether the rows were written.
            schema = this.GetSchema(schema);
            this.OpenConnection();
            try
            {
                var tableCreator = new PgTableCreator
                {
                    Connection = this.Connection,
                    DestinationTableName = tableName,
                    DestinationTableSchema = schema
                };
                var retFlag = (tableCreator.CreateFromDataTable(dataTable) > 0);

                // GetDataTable and UpdateDataTable each open and close the shared connection
                // themselves.
                var destinationTable = this.GetDataTable(tableName, this.GetSelectAllQuery(tableName, schema), true);
                foreach (DataRow row in dataTable.Rows)
                {
                    if (row.RowState == DataRowState.Unchanged)
                    {
                        // ImportRow keeps each row's RowState, and only Added rows are inserted by
                        // UpdateDataTable. SetAdded is only allowed on Unchanged rows, hence the
                        // check; rows already Added stay as they are.
                        row.SetAdded();
                    }

                    destinationTable.ImportRow(row);
                }

                this.UpdateDataTable(destinationTable, schema);
                return retFlag;
            }

            finally
            {
                this.CloseConnection();
            }
        }
        #region Implementation of IDisposable

        /// <inheritdoc />
        public void Dispose()
        {
            // Closes the shared connection. While a transaction is open, CloseConnection returns
            // without closing, so the connection stays open.
            this.CloseConnection();
        }
        #endregion
    }
}
