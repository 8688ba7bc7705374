/*
 * Implements the IDatabase contract over one SQLite file. It reads tables into ADO.NET DataTables
 * and DataSets, writes changes back through statements generated by a command builder, reports
 * schema, and creates databases, tables and the FDO metadata tables. Public operations follow the
 * same open/close pattern: SetConnection creates the SQLiteConnection lazily, OpenConnection opens
 * it once the file is found, and CloseConnection closes and drops it. While a transaction from
 * BeginTransaction is pending, CloseConnection does nothing, so every call up to CommitTransaction
 * or RollbackTransaction shares one open connection and sees uncommitted work. Column schemas are
 * cached per table name for the lifetime of the instance.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;

using System.Data.SQLite;


using CynoDor.Contracts.Data;
using CynoDor.Extensions;
using CynoDor.Data.SQLite.DataTypes;

namespace CynoDor.Data.SQLite
{
	public partial class SqliDatabase : IDatabase, IDisposable
	{
		#region Fields

		/// <summary>
		/// Built from DbSettings the first time ConnectionString is read, then reused.
		/// </summary>
		private string _connectionString;
		/// <summary>
		/// Set by BeginTransaction until commit or rollback; while it is set, CloseConnection
		/// leaves Connection open and reads enlist in this transaction.
		/// </summary>
		private SQLiteTransaction _transaction;
		/// <summary>
		/// Reader schema tables keyed by table name, filled by GetSchemaTable and never refreshed,
		/// so a table recreated with other columns keeps its first schema in this instance.
		/// </summary>
		private Dictionary<string, DataTable> _schemaTables;

		#endregion

		#region Constructors

		public SqliDatabase(SqliSettings dbSettings)
		{
			DbSettings = dbSettings;
		}

		/// <summary>
		/// Opens a database file with no password.
		/// </summary>
		public SqliDatabase(string database)
		{
			DbSettings = new SqliSettings(database, null);
		}

		#endregion

		#region Properties

		private string ConnectionString
		{
			// Computed lazily, so DbSettings must be set before the first connection is created.
			get { return _connectionString ?? (_connectionString = GetConnectionString(DbSettings)); }
		}


		/// <summary>
		/// When set, it becomes the CommandTimeout only in ExecuteScalar and ExecuteNonQuery; the
		/// DataTable readers keep the provider default.
		/// </summary>
		public int? Timeout { get; set; }


		private SqliSettings DbSettings { get; }

		public IDbSettings DbSet
		{
			get { return DbSettings; }
		}

		public bool HasTransaction
		{
			get { return _transaction != null; }
		}

		/// <summary>
		/// Created on demand and set back to null by CloseConnection, so it can be null between
		/// operations.
		/// </summary>
		public SQLiteConnection Connection { get; set; }

		#endregion

		#region Methods

		/// <summary>
		/// Only creates the connection object; opening is left to OpenConnection.
		/// </summary>
		private void SetConnection()
		{
			if (Connection == null)
			{
				Connection = new SQLiteConnection(ConnectionString);
			}
		}

		private void CloseConnection()
		{
			// A pending transaction needs its connection, so closing waits until the transaction
			// ends.
			if (Connection == null || HasTransaction)
			{
				return;
			}

			Connection.Close();
			Connection = null;
		}

		public void OpenConnection()
		{
			SetConnection();

			// Returning early lets nested calls within one operation reuse the open connection.
			if (Connection.State == ConnectionState.Open)
			{
				return;
			}

			// SQLite would otherwise open a missing path as a new empty database, so a wrong path
			// fails here instead.
			if (!File.Exists(DbSettings.Database))
			{
				throw new FileNotFoundException("Datenbank " + DbSettings.Database.Highlight() + " nicht gefunden.");
			}

			Connection.Open();
		}

		private string GetConnectionString(SqliSettings dbSettings)
		{
			// Backslashes become forward slashes, e.g. C:\data\a.sqlite becomes C:/data/a.sqlite.
			var connBuilder = new SQLiteConnectionStringBuilder
			{
				DataSource = dbSettings.Database.Replace("\\", "/"),
				Password = dbSettings.Password
			};
			return connBuilder.ConnectionString;
		}

		public bool DatabaseExists(string database)
		{
			// Checks the path it is given, not the configured database.
			return File.Exists(database);
		}

		#endregion

		#region DataTable Operations

		/// <summary>
		/// GetSelectAllQuery
		/// </summary>
		/// <param name="tableName"></param>
		/// <returns> select * Query </returns>
		public string GetSelectAllQuery(string tableName)
		{
			// The name goes in unquoted, since HandleTableName returns it unchanged.
			return "select * from " + HandleTableName(tableName);
		}

		/// <summary>
		/// Runs any SQL and returns all of its rows, enlisting in a pending transaction; the
		/// connection closes afterwards unless that transaction holds it.
		/// </summary>
		private DataTable GetDataTableFromCommand(string sqlCmd)
		{
			OpenConnection();

			try
			{
				using (var sqlCommand = new SQLiteCommand(sqlCmd, Connection))
				{
					using (var da = new SQLiteDataAdapter(sqlCommand))
					{
						da.SelectCommand.Transaction = _transaction;
						// Columns get plain .NET types instead of provider-specific ones.
						da.ReturnProviderSpecificTypes = false;

						var dataTable = new DataTable();
						// BeginLoadData suspends notifications, index upkeep and constraints
						// during Fill; EndLoadData turns them back on.
						dataTable.BeginInit();
						dataTable.BeginLoadData();

						da.Fill(dataTable);

						dataTable.EndLoadData();
						dataTable.EndInit();
						return dataTable;
					}
				}
			}
			finally
			{
				CloseConnection();
			}
		}

		/// <summary>
		/// Liefert eine Datatable mit tableName zurück.
		/// </summary>
		/// <param name="tableName"></param>
		/// <returns></returns>
		public DataTable GetDataTable(string tableName)
		{
			// An empty query makes the full overload fall back to select all.
			return GetDataTable(tableName, "");
		}

		/// <summary>
		/// Gibt eine Datatable mit tableName zurück.
		/// </summary>
		/// <param name="tableName"></param>
		/// <param name="query"></param>
		/// <param name="addKey"></param>
		/// <returns>Eine Datatable.</returns>
		public DataTable GetDataTable(string tableName, string query, bool addKey = true)
		{
			return GetDataTable(tableName, query, CommandType.Text, null, addKey);
		}

		/// <summary>
		/// Loads a table with column types corrected from GetColumns. FillSchema first builds
		/// columns from the reader. Each column whose type differs from the SqliColumn type is then
		/// replaced at the same ordinal by a new column of that type. Rows are filled only after
		/// this, so values convert into the corrected types.
		/// </summary>
		public DataTable GetDataTable(string tableName, string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params, bool addKey = true)
		{
			// Read before opening, because GetColumns opens and closes the connection itself
			// through GetSchemaTable and TableExists.
			var pgsqlPragmaTableInfos = GetColumns(tableName);

			OpenConnection();

			try
			{
				using (var sqlCommand = new SQLiteCommand(cmdText, Connection))
				{
					sqlCommand.CommandType = cmdTyp;
					sqlCommand.Transaction = _transaction;
					// An empty text is replaced by select all, e.g. GetDataTable("orte") runs
					// "select * from orte".
					sqlCommand.CommandText = cmdText.IsNotEmpty() ? cmdText : GetSelectAllQuery(tableName);

					if (@params != null)
					{
						foreach (var param in @params)
						{
							// Parameter names must match the placeholders in the command text,
							// e.g. "@id".
							sqlCommand.Parameters.AddWithValue(param.Name, param.Value);
						}
					}

					using (var da = new SQLiteDataAdapter(sqlCommand))
					{
						da.SelectCommand.Transaction = _transaction;
						da.ReturnProviderSpecificTypes = false;

						var dataTable = new DataTable();
						dataTable.BeginInit();
						dataTable.BeginLoadData();

						da.FillSchema(dataTable, SchemaType.Source);
						foreach (SqliColumn pgsqlPragmaTableInfo in pgsqlPragmaTableInfos)
						{
							var oldCol = dataTable.Columns[pgsqlPragmaTableInfo.Name];
							// Columns missing from the result, or already of the right type, stay
							// as FillSchema built them.
							if (oldCol == null || pgsqlPragmaTableInfo.Type == oldCol.DataType) continue;

							var ordinal = oldCol.Ordinal;
							// Removing and re-adding loses what FillSchema set on the old column,
							// so the ordinal is saved first and restored after.
							dataTable.Columns.Remove(oldCol);

							var dataColumn = new DataColumn(pgsqlPragmaTableInfo.Name, pgsqlPragmaTableInfo.Type);
							dataTable.Columns.Add(dataColumn);
							dataColumn.SetOrdinal(ordinal);

							if (!pgsqlPragmaTableInfo.IsPrimaryKey) continue;

							// Each replaced key column overwrites PrimaryKey, so the last one
							// handled becomes the only key.
							dataTable.PrimaryKey = new[] { dataColumn };
						}

						da.Fill(dataTable);

						// Set after Fill so UpdateDataTable can later build its select from this
						// name.
						dataTable.TableName = tableName;
						dataTable.EndLoadData();
						dataTable.EndInit();
						return dataTable;
					}
				}
			}
			finally
			{
				CloseConnection();
			}
		}

        /// <summary>
        /// Writes the pending inserts, updates and deletes back to the table named by dt.TableName.
        /// The adapter's select gives SQLiteCommandBuilder the columns and key it needs to generate
        /// the write statements. Returns true on success; provider errors propagate.
        /// </summary>
        public bool UpdateDataTable(DataTable dt)
		{
			OpenConnection();

			try
			{
				using (var da = new SQLiteDataAdapter(GetSelectAllQuery(dt.TableName), Connection))
				{
					//wegen hardSaveRows. Hinweis: Fehler Update benötigt die Updatecommands
					da.MissingSchemaAction =  MissingSchemaAction.AddWithKey;

					da.SelectCommand.Transaction = _transaction;
					using (new SQLiteCommandBuilder(da))
					{
						dt.EndInit();
						da.Update(dt);
						// Leaves every row Unchanged, so a later GetChanges in UpdateDataSet no
						// longer sees these rows.
						dt.AcceptChanges();
						return true;
					}
				}
			}
			finally
			{
				CloseConnection();
			}
		}
		#endregion

		#region DataSet Operations

		/// <summary>
		/// Reads every table returned by GetTables into one DataSet, or returns null if there are
		/// none. With useFdo, each table goes through GetDataTable and its type corrections.
		/// Otherwise each table is filled with plain reader types and its key added through
		/// AddWithKey.
		/// </summary>
		public DataSet GetDataSet(string name = null, bool useFdo = false)
		{
			try
			{
				// ToList runs the GetTables iterator to the end, so its connection is closed
				// before this method opens one.
				var tables = GetTables().ToList();

				OpenConnection();

				if (tables.Count <= 0)
				{
					return null;
				}

				var ds = name.IsNullOrEmpty() ? new DataSet() : new DataSet(name);

				ds.BeginInit();
				foreach (ITable table in tables)
				{
					//schauen ob wir die FDO nutzen wollen

					if (useFdo)
					{
						// GetDataTable names the table itself and closes the connection when it
						// finishes.
						ds.Tables.Add(GetDataTable(table.Name));
						continue;
					}

					var dt = new DataTable();
					dt.BeginInit();
					dt.BeginLoadData();

					dt.TableName = table.Name;

					// AddWithKey gives each DataTable a PrimaryKey, which later updates rely on.
					using (var da = new SQLiteDataAdapter(GetSelectAllQuery(table.Name), Connection){MissingSchemaAction = MissingSchemaAction.AddWithKey} )
					{
						da.Fill(dt);
						ds.Tables.Add(dt);

						dt.EndLoadData();
						dt.EndInit();
					}


				}
				ds.EndInit();
				return ds;
			}
			finally
			{
				CloseConnection();
			}
		}

		/// <summary>
		/// Writes the parent and then the child table of each relation, then writes every table if
		/// changes remain anywhere. A table named in several relations is written each time, but
		/// only the first write finds pending rows, because UpdateDataTable accepts them.
		/// </summary>
		public bool UpdateDataSet(DataSet ds)
		{
			try
			{
				OpenConnection();

				foreach (DataRelation dr in ds.Relations)
				{
					UpdateDataTable(dr.ParentTable);
					UpdateDataTable(dr.ChildTable);
				}

				// GetChanges returns null when no row in any table is added, modified or deleted.
				if (ds.GetChanges() != null)
				{
					foreach (DataTable dataTable in ds.Tables)
					{
						UpdateDataTable(dataTable);
					}
				}
				return true;
			}
			finally
			{
				CloseConnection();
			}
		}

		#endregion

		#region Schema Abfragen

		/// <summary>
		///     Liefert alle Spalten
		/// </summary>
		/// <param name="tableName"></param>
		/// <param name="schema"></param>
		/// <returns></returns>
		public IEnumerable<IColumn> GetColumns(string tableName, string schema = "")
		{
			return GetColumns(tableName);
		}

        /// <remarks> Bestehende Methode wurde erweitert, um fdo_columns abzufragen</remarks>
		public IEnumerable<SqliColumn> GetColumns(string tableName)
		{
			if (string.IsNullOrEmpty(tableName))
			{
				return new List<SqliColumn>();
			}
		    var defaultOrder = 0;
			// ToList runs the Select immediately, so defaultOrder counts once per column in schema
			// order.
			var columnInfos = GetSchemaTable(tableName).AsEnumerable()
				.Select(r => new SqliColumn(r.GetString("ColumnName"))
				{
					DataType = r.GetString("DataTypeName"), 					
					IsPrimaryKey = r.GetBoolean("IsKey"),
					DefaultOrder = defaultOrder++
				})
				.ToList();

			if (TableExists("fdo_columns"))
			{				
				try
				{
					// SQLite's built-in lower() folds only ASCII letters, so the umlauts are
					// mapped by hand to match the .NET ToLower value bound below; e.g. "ÄRZTE"
					// becomes "ärzte".
					var query = "SELECT * FROM fdo_columns WHERE replace(replace(replace(lower(f_table_name), 'Ä', 'ä'), 'Ü', 'ü'), 'Ö', 'ö') = @tableName;";
					OpenConnection();
					using (var sqlCommand = new SQLiteCommand(query, Connection))
					{
						sqlCommand.Parameters.AddWithValue("@tableName", tableName.ToLower());
						using (var reader = sqlCommand.ExecuteReader())
						{
							while (reader.Read())
							{
                                var dataTypeLength = 0;
                                var dataTypeDecimalplaces = 0;
								var colName = reader.GetString("f_column_name");
								var val = reader.GetInt32("fdo_data_type");
								// Only doubles, decimals and strings carry a size; other types
								// keep 0 and 0. A decimal with precision 10 and scale 2 gives
								// length 10 and 2 decimal places.
								switch (val)
								{
									case (int)Contracts.FdoDataType.dtDouble:
										dataTypeLength = reader.GetInt32("fdo_data_precision");
										dataTypeDecimalplaces = 0;
										break;
									case (int)Contracts.FdoDataType.dtDecimal:
										dataTypeLength = reader.GetInt32("fdo_data_precision");
										dataTypeDecimalplaces = reader.GetInt32("fdo_data_scale");
										break;
									case (int)Contracts.FdoDataType.dtString:
										dataTypeLength = reader.GetInt32("fdo_data_length");
										break;
								}

		                        // The stored code is cast unchecked, so a code with no named
		                        // member still becomes a SqliDataType value.
		                        var fdoDataType2 = (SqliColumn.SqliDataType) val;

		                        // Names match exactly and case-sensitively; FDO rows for unknown
		                        // columns are ignored.
		                        var columnInfo = columnInfos.FirstOrDefault(c => c.Name == colName);
		                        if (columnInfo != null)
		                        {
		                            columnInfo.DataType2 = fdoDataType2;
		                            columnInfo.DataTypeLength = dataTypeLength;
		                            columnInfo.DataTypeDecimalplaces = dataTypeDecimalplaces;
		                        }
							}
						}
					}
				}
				catch
				{
					// A failure while reading fdo_columns returns the list with whatever FDO
					// details were applied before it.
					return columnInfos;
				}
				finally
				{
					CloseConnection();
				}
			}

			return columnInfos;
		}

		/// <summary>
		/// Erstellt die Datenbank und alle Tabellen. Inhalt wird nicht einbezogen.
		/// </summary>
		/// <param name="tables">Alle Tabellen</param>
		/// <returns>ok</returns>
		public bool CreateDatabaseFromDataset(DataSet tables)
		{
			var result = true;

			CreateDatabase(DbSettings.Database);

			foreach (DataTable dataTable in tables.Tables)
			{
				result &= CreateTableFromDatatableWithContent(dataTable, dataTable.TableName);
			}

			return result;
		}

		/// <summary>
		/// Erstellt eine Datentable anhand der Daten einer DataTable.
		/// </summary>
		/// <param name="dataTable"></param>
		/// <param name="tableName"></param>
		/// <returns>ok</returns>
		public bool CreateTableFromDatatableWithContent(DataTable dataTable, string tableName)
		{
			// Table creation and row inserts run in one transaction, so every call below shares
			// this connection.
			OpenConnection();
			try
			{
				BeginTransaction();

				// True when the creator reports a positive count; rows are inserted either way.
				var result = new SqliTableCreator
				{
					Connection = Connection, 
					DestinationTableName = tableName, 
					Transaction = _transaction
				}.CreateFromDataTable(dataTable) > 0;

				// Reads back the new, empty table to get a DataTable that carries the database
				// schema and name, ready for rows.
				DataTable newDataTable = GetDataTable(tableName, GetSelectAllQuery(tableName));

				foreach (DataRow row in dataTable.Rows)
				{
					// ImportRow keeps row state and the adapter skips Unchanged rows, so they are
					// marked Added; this also changes the rows in the caller's table.
					if (row.RowState == DataRowState.Unchanged) row.SetAdded();
					newDataTable.ImportRow(row);
				}

				UpdateDataTable(newDataTable);

				CommitTransaction();
				return result;
			}
			finally
			{
				// After a commit, _transaction is null and this does nothing; after an exception,
				// it undoes the table and its rows.
				RollbackTransaction();
				CloseConnection();
			}
		}

		/// <summary>
		/// Creates spatial_ref_sys, geometry_columns and fdo_columns; if one already exists, CREATE
		/// TABLE fails and ExecuteScalar rethrows with the statement appended.
		/// </summary>
		public void CreateFdoTables()
		{
			OpenConnection();

			try
			{
				ExecuteScalar("CREATE TABLE spatial_ref_sys (srid INTEGER PRIMARY KEY, sr_name TEXT, auth_name TEXT, auth_srid INTEGER, srtext TEXT, sr_xytol REAL, sr_ztol REAL);");
				ExecuteScalar("CREATE TABLE geometry_columns (f_table_name TEXT, f_geometry_column TEXT, geometry_type INTEGER, geometry_dettype INTEGER, coord_dimension INTEGER, srid INTEGER, geometry_format TEXT);");
				ExecuteScalar("CREATE TABLE fdo_columns (f_table_name TEXT, f_column_name TEXT, f_column_desc TEXT, fdo_data_type INTEGER, fdo_data_details INTEGER, fdo_data_length INTEGER, fdo_data_precision INTEGER, fdo_data_scale INTEGER);");
			}
			finally
			{
				CloseConnection();
			}
		}

		/// <summary>
		/// Returns the schema of a reader over the table (ColumnName, DataTypeName, IsKey and so
		/// on), cached under the name from HandleTableName, which ignores the schema.
		/// </summary>
		public DataTable GetSchemaTable(string tableName, string schema = "")
		{
			if (_schemaTables == null) _schemaTables = new Dictionary<string, DataTable>();

			var tableNameFull = HandleTableName(schema, tableName);
		    if (!_schemaTables.ContainsKey(tableNameFull))
		    {
		        SetConnection();
				try
				{
					OpenConnection();

					// LIMIT 1 keeps the query small; only the reader's schema is used.
					using (var sqlCommand = new SQLiteCommand("select * From " + tableNameFull + " LIMIT 1", Connection))
		            {
		                sqlCommand.CommandType = CommandType.Text;
		                var table = sqlCommand.ExecuteReader().GetSchemaTable();
		                _schemaTables.Add(tableNameFull, table);
		            }
				}
				finally
		        {
		            CloseConnection();
		        }
		    }

		    return _schemaTables[tableNameFull];
		}
		#endregion

		#region Tabellen Überarbeiten / Erstellen

		/// <summary>
		/// Opens the connection and starts a transaction on it. The CloseConnection in finally then
		/// sees the transaction and keeps the connection open, but closes it if starting the
		/// transaction fails. A second call before commit or rollback throws.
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

				_transaction = Connection.BeginTransaction();
			}
			finally
			{
				CloseConnection();
			}
		}

		public void CommitTransaction()
		{
			// Does nothing when there is no transaction.
			if (_transaction == null) return;

			_transaction.Commit();
			// Closes through the transaction's own connection; Connection stays assigned but
			// closed, so the next OpenConnection reopens it.
			if (_transaction.Connection?.State == ConnectionState.Open)
			{
				_transaction.Connection.Close();
			}
			_transaction = null;
		}

		public void RollbackTransaction()
		{
			if (_transaction == null) return;

			_transaction.Rollback();
			CloseConnection();
			// Cleared only after the rollback has run.
			_transaction = null;
		}

        /// <summary>
        /// Liefert Alle Tabellen einer Sqlite Datenbank
        /// </summary>
        /// <returns>SqliTables</returns>
        public IEnumerable<ITable> GetTables(string schema = "")
		{
			return GetTables(false);
		}

        /// <summary>
        /// Liefert Alle Tabellen einer Sqlite Datenbank
        /// </summary>
        /// <param name="includeSystemTables"></param>
        /// <returns>SqliTables</returns>
		public IEnumerable<ITable> GetTables(bool includeSystemTables)
		{
			OpenConnection();
			try
			{
				// Unless system tables are requested, the FDO metadata tables and sqlite_sequence
				// are left out.
				var query = "SELECT * FROM sqlite_master WHERE type IN ('table', 'view') " + (!includeSystemTables ? "AND tbl_name Not In ('fdo_columns', 'geometry_columns', 'spatial_ref_sys', 'sqlite_sequence')" : "") + ";";

				using (var cmd = new SQLiteCommand(query, Connection))
				{
					using (var dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							yield return new SqliTable
							{
								Name = dr.GetString("tbl_name"),
								TableTypeName = dr.GetString("type")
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

		public bool TableExists(string tableName, string schema = "")
		{
			// Single quotes are doubled so the name forms a valid literal, e.g. tab'a becomes
			// 'tab''a'.
			var result = ExecuteScalar
			(
				"SELECT EXISTS (SELECT * FROM sqlite_master WHERE type IN ('table', 'view') AND tbl_name = '" + tableName?.Replace("'", "''") + "');");

			// The provider returns EXISTS as an Int64 of 0 or 1, hence the cast to long.
			return (long)result > 0;
		}

		public object ExecuteScalar(string query)
		{
			return ExecuteScalar(query, CommandType.Text, null);
		}

		/// <summary>
		/// Any failure, including a missing file reported by OpenConnection, is rethrown as a plain
		/// Exception whose message ends with the command text and whose InnerException is the
		/// original.
		/// </summary>
		public object ExecuteScalar(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
		{
			try
			{
				SetConnection();
				try
				{
					OpenConnection();

					using (var sqlCommand = new SQLiteCommand(cmdText, Connection))
					{
						sqlCommand.CommandType = cmdTyp;
						if (Timeout != null)
						{
							sqlCommand.CommandTimeout = Timeout.Value;
						}

						if (@params != null)
						{
							foreach (var param in @params)
							{
								var newParam = new SQLiteParameter(param.Name, param.Value);
								sqlCommand.Parameters.Add(newParam);
							}
						}

						return sqlCommand.ExecuteScalar();
					}
				}
				finally
				{
					CloseConnection();
				}
			}
			catch (Exception e)
			{
				throw new Exception(e.Message + Environment.NewLine + cmdText, e);
			}
		}

		public ITableInfo GetTableInfo(string tableName, string schema = "")
		{
			var tableData = GetDataTableFromCommand("pragma table_info('" + tableName?.Replace("'", "''") + "');");
			if (tableData == null)
			{
				return null;
			}

			var result = new TableInfo { TableName = tableName };

			var position = 0;
			foreach (DataRow row in tableData.Rows)
			{
				var colInfo = new ColumnInfo
				{
					ColumnName = row.GetString("name"),
					AllowNull = row.GetInt32("notnull") == 0,
					Position = position
				};

				#region ie daten

				var dataTypeFullName = row.GetString("type");
				// Declared types match exact text, ignoring case; as coded, integer maps to Int16
				// and smallint to Byte.
				switch (dataTypeFullName.ToLower())
				{
					case "boolean":
						colInfo.DataTypeFullName = typeof(bool).FullName;
						break;
					case "double":
					case "float":
						colInfo.DataTypeFullName = typeof(double).FullName;
						break;
					case "smallint":
						colInfo.DataTypeFullName = typeof(byte).FullName;
						break;
					case "integer":
						colInfo.DataTypeFullName = typeof(short).FullName;
						break;
					case "varchar":
						colInfo.DataTypeFullName = typeof(string).FullName;
						break;
					case "date":
						colInfo.DataTypeFullName = typeof(DateTime).FullName;
						break;
					default:
						// "VARCHAR(50)" gives String with ColumnSize 50. "varchar(max)" gives
						// String and leaves the size unset, because the size does not parse. Any
						// other type keeps its declared text, e.g. "TEXT".
						if (dataTypeFullName.ToLower().StartsWith("varchar("))
						{
							colInfo.DataTypeFullName = typeof(string).FullName;
							var size = dataTypeFullName.Substring(dataTypeFullName.IndexOf("(", StringComparison.Ordinal) + 1).TrimEnd(')');
							int temp;
							if (int.TryParse(size, out temp))
							{
								colInfo.ColumnSize = temp;
							}
						}
						else
						{
							colInfo.DataTypeFullName = dataTypeFullName;
						}
						break;
				}

				#endregion

				var default_value = row.GetString("dflt_value");
				// Only a non-empty default is copied.
				if (!string.IsNullOrEmpty(default_value))
				{
					colInfo.DefaultValue = default_value;
				}

				result.ColumnInfos.Add(colInfo);
				position++;
			}

			return result;
		}

		/// <summary>
		/// Names pass through unchanged and unquoted.
		/// </summary>
		public string HandleColumnName(string value)
		{
			return value;
		}

		public string HandleTableName(string value)
		{
			return value;
		}

		/// <summary>
		/// The schema argument is dropped; only the table name is used.
		/// </summary>
		public string HandleTableName(string schema, string tableName)
		{
			return tableName;
		}

		public string GetSchemaName(string tableName)
		{
			return "";
		}

		public int ExecuteNonQuery(string query)
		{
			return ExecuteNonQuery(query, CommandType.Text, null);
		}


		public int ExecuteNonQuery(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
		{
			return ExecuteNonQuery(cmdText, cmdTyp, null, @params);
		}

		/// <summary>
		/// Handles Timeout and errors as ExecuteScalar does, and returns the provider's count of
		/// affected rows.
		/// </summary>
		public int ExecuteNonQuery(string cmdText, CommandType cmdTyp, int? timeoutVal, List<IDatabase.DataParameter> @params)
		{
			try
			{
				SetConnection();
				try
				{
					OpenConnection();

					using (var sqlCommand = new SQLiteCommand(cmdText, Connection))
					{
						sqlCommand.CommandType = cmdTyp;
						if (Timeout != null)
						{
							sqlCommand.CommandTimeout = Timeout.Value;
						}

						if (@params != null)
						{
							foreach (var param in @params)
							{
								var newParam = new SQLiteParameter(param.Name, param.Value);
								sqlCommand.Parameters.Add(newParam);
							}
						}

						return sqlCommand.ExecuteNonQuery();
					}
				}
				finally
				{
					CloseConnection();
				}
			}
			catch (Exception e)
			{
				throw new Exception(e.Message + Environment.NewLine + cmdText, e);
			}
		}

		/// <summary>
		/// Builds one definition per column with CommandAction.Add, marking columns named in the
		/// primary key, and joins them with commas into CREATE TABLE. A non-null key column Id
		/// gives "Id &lt;type&gt; PRIMARY KEY".
		/// </summary>
		public void CreateTable(ITableInfo tableInfo)
		{
			var colList = tableInfo.ColumnInfos.Select(c => GetColumnCommand(c, CommandAction.Add, tableInfo.PrimaryKey?.ColumnInfos.Any(ci => ci.ColumnName == c.ColumnName) ?? false)).ToArray();

			var columnDefinitions = colList.Join(",");
			ExecuteNonQuery("CREATE TABLE " + HandleTableName(tableInfo.TableSchema, tableInfo.TableName) + " (" + columnDefinitions + ")");
		}

		public void AddColumn(string tableName, IColumnInfo columnInfo, string schema = "")
		{
		}


		public void DropColumn(string tableName, string columnName, string schema = "")
		{
		}

		public void AlterColumn(string tableName, IColumnInfo columnInfo, string schema = "")
		{
		}

		public bool IndexExists(IIndexInfo indexInfo)
		{
			//Sqli erstellt index immer automatisch
			return true;
		}

		public void CreateIndex(IIndexInfo indexInfo)
		{
			//Sqli erstellt index immer automatisch
		}

		/// <summary>
		/// Creates the file first, then adds the FDO metadata tables through CreateFdoTables.
		/// </summary>
		public void CreateDatabase(string databaseName)
		{
            SQLiteConnection.CreateFile(databaseName);
            
            CreateFdoTables();
        }

		public void CreateRelationShip(IRelationShipInfo relInfo)
		{
			//Sqli erstellt relation immer automatisch
		}

		public void CreateTrigger(ITriggerInfo trigInfo)
		{
		}

		public void DropTrigger(ITriggerInfo trigInfo)
		{
		}

		public void DropView(IViewInfo viewInfo)
		{
			// An empty view name does nothing, and IF EXISTS means a missing view raises no error.
			if (string.IsNullOrEmpty(viewInfo.ViewName))
			{
				return;
			}

			ExecuteNonQuery("DROP VIEW If EXISTS " + HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName));
		}

		public void DropTable(string tableName, string schema = "")
		{
			if (string.IsNullOrEmpty(tableName))
			{
				return;
			}

			ExecuteNonQuery("DROP TABLE If EXISTS " + HandleTableName(schema, tableName));
		}

		private string GetColumnType(string dataTypeFullName, int columnSize, int numericDecimalPlaces)
		{
			// Delegates to SqliTableCreator.SqlGetType, passing columnSize in both size positions.
			return SqliTableCreator.SqlGetType(dataTypeFullName, columnSize, columnSize, numericDecimalPlaces);
		}

		/// <summary>
		/// Turns newID() into a SQLite expression for a random lowercase string in 8-4-4-4-12 hex
		/// groups, with 4 as the first digit of the third group and 8, 9, a or b as the first of
		/// the fourth. It turns getDate() into CURRENT_TIMESTAMP. Other values pass through as
		/// written; null or empty gives no clause.
		/// </summary>
		private string GetDefaultValue(IColumnInfo columnInfo)
		{
			var default_value = columnInfo.DefaultValue;
			switch (default_value)
			{
				case "newID()":
					default_value = "(lower(hex(randomblob(4))) || '-' || lower(hex(randomblob(2))) || '-4' || substr(lower(hex(randomblob(2))),2) || '-' || substr('89ab',abs(random()) % 4 + 1, 1) || substr(lower(hex(randomblob(2))),2) || '-' || lower(hex(randomblob(6))))";
					break;
				case "getDate()":
					default_value = "CURRENT_TIMESTAMP";
					break;
			}

			return !default_value.IsNullOrEmpty() ? " DEFAULT " + default_value : "";
		}

		/// <summary>
		/// For Add this returns text such as "Name &lt;type&gt; NOT NULL DEFAULT 'x'". A column
		/// with no name or type gives an empty string.
		/// </summary>
		private string GetColumnCommand(IColumnInfo columnInfo, CommandAction action, bool isPk)
		{
			if (string.IsNullOrEmpty(columnInfo?.ColumnName) || string.IsNullOrEmpty(columnInfo.DataTypeFullName))
			{
				return "";
			}

			var cmd = new StringBuilder();

			cmd.AppendFormat("{0} ", HandleColumnName(columnInfo.ColumnName));

			if (action == CommandAction.Alter)
			{
				cmd.Append("TYPE ");
			}

			// AutoValue columns get "serial " instead of the mapped type.
			cmd.Append(columnInfo.AutoValue
				? "serial "
				: GetColumnType
				(
					columnInfo.DataTypeFullName,
					columnInfo.ColumnSize,
					columnInfo.ColumnDecimalPlaces
				));

			if (action == CommandAction.Add && !columnInfo.AllowNull)
			{
				// A non-nullable key column gets PRIMARY KEY instead of NOT NULL; a nullable
				// column gets neither, even when it is a key.
				cmd.Append(!isPk ? " NOT NULL" : " PRIMARY KEY");
			}

			var defaultValue = GetDefaultValue(columnInfo);
			if (!string.IsNullOrEmpty(defaultValue))
			{
				// For Alter, "SET DEFAULT " goes before the " DEFAULT ..." text from
				// GetDefaultValue.
				if (action == CommandAction.Alter)
				{
					cmd.Append("SET DEFAULT ");
				}
				cmd.Append(defaultValue);
			}

			return cmd.ToString();
		}

		#endregion

		#region IDisposable Members

		private enum CommandAction
		{
			Add,
			Alter
		}

		/// <summary>
		/// Closes and drops the connection unless a transaction is still pending.
		/// </summary>
		public void Dispose()
		{
			CloseConnection();
		}

		#endregion
	}
}
