/*
 * Implements the IDatabase contract for an Access database file through OLE DB, using the Jet or
 * the ACE provider chosen in the nested MDBSettings. Most methods that touch the database follow
 * one pattern: they get a connection from OpenConnection, run a command or data adapter on it with
 * the current transaction attached, then pass the connection to CloseConnection in a finally
 * block. Two fields are shared state that change this pattern. While an exclusive connection or a
 * transaction is held, OpenConnection returns that connection and CloseConnection leaves it open,
 * so consecutive calls run on one connection. OpenExclusiveConnection must come before
 * BeginTransaction if both are wanted, and the transaction must be committed or rolled back before
 * CloseExclusiveConnection. The DDL methods build Access SQL text from table and column info
 * objects and run it through ExecuteNonQuery.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Linq;
using System.Text;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Data
{
	/// <summary>
	/// Holds the connection settings plus two pieces of mutable state, the current transaction and
	/// the exclusive connection. Every call reads these when it gets and releases a connection, so
	/// the result of one call depends on which of them earlier calls left set.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class Access : IDatabase
	{
		#region MDBSettings

		/// <summary>
		/// Einstellungen für den Access-Connector.
		/// </summary>
		[Serializable()]
		public class MDBSettings : IDbSettings
		{
			/// <summary>
			/// Liste weiterer Parameter.
			/// </summary>
			private MDBSettings()
			{
				// Seeds the parameter list with an engine entry holding the Jet provider name. A
				// settings object that never touches UseJet, UseAce or Engine therefore connects
				// through Jet. Both public constructors chain here before storing path and
				// password.
				_additionalParameters = new List<IDbSettings.DbParameter>() { new IDbSettings.DbParameter("engine", JetProvider) };
			}

			/// <summary>
			/// Konstruktor.
			/// </summary>
			/// <param name="dbPath">Pfad zur Datenbank.</param>
                        /// <param name="pwd">Datenbank Passwort.</param>
			public MDBSettings(string dbPath, string pwd)
                                : this()
                        {
                                // The single-argument constructor passes an empty password.
                                // OpenConnection adds the database password clause to the
                                // connection string only when Password is not empty.
                                _pathMdb = dbPath;
                                _pwd = pwd;
                        }

                        /// <summary>
                        /// Konstruktor.
                        /// </summary>
                        /// <param name="dbPath">Pfad zur Datenbank.</param>
			public MDBSettings(string dbPath)
                                : this(dbPath, "")
                        {
                        }

                        private readonly string _pwd;
                        /// <summary>
                        /// Read by OpenConnection each time it builds a connection string, to
                        /// decide whether to add the Jet OLEDB:Database Password clause.
                        /// </summary>
                        public string Password => _pwd.ConvertTo<string>();

                        private readonly string _pathMdb;
                        /// <summary>
                        /// Becomes the Data Source of the OLE DB connection string, so it must be
                        /// the path of the database file.
                        /// </summary>
                        public string Database => _pathMdb.ConvertTo<string>();

			/// <summary>
			/// Access connects to a file, so the user name, server and integrated security members
			/// return constants to satisfy IDbSettings. OpenConnection does not read them.
			/// </summary>
			public string UserName
			{
				get { return ""; }
			}
			public bool IntegratedSecurity
			{
				get { return false; }
			}

			public string Server
			{
				get { return ""; }
			}

			/// <summary>
                        /// Prüft oder setzt, ob der Jet-Provider.
                        /// </summary>
			public bool UseJet
			{
				get
				{
					return this.Engine.IsEqual(JetProvider);
				}
				// Setting false selects the ACE provider rather than clearing anything. UseJet and
				// UseAce are two views of one engine value, so the last setter call wins.
				set { this.Engine = value ? JetProvider : AceProvider; }
			}

			/// <summary>
                        /// Prüft oder setzt, ob der ACE-Provider.
                        /// </summary>
			public bool UseAce
			{
				get
				{
					return this.Engine.IsEqual(AceProvider);
				}
				// Mirror of UseJet: false selects Jet. For example, UseAce = true followed by
				// UseJet = true leaves Engine at the Jet provider name.
				set { this.Engine = value ? AceProvider : JetProvider; }
			}

			/// <summary>
                        /// Prüft oder setzt den zu verwendenden Treiber.
                        /// </summary>
			public string Engine
			{
				get
                                {
                                        // The value read here is written verbatim as the Provider
                                        // part of the connection string in OpenConnection.
                                        return this.GetParameter("engine").ConvertTo(JetProvider);
                                }
                                // Private, so outside code can choose the engine only through
                                // UseJet or UseAce. Those setters can store only one of the two
                                // provider names.
                                private set
                                {
                                        this.SetParameter("engine", value.ToString());
                                }
                        }

                        /// <summary>
                        /// The getter below hands out this same list. Code holding the settings can
                        /// therefore add, remove or replace entries, including the engine entry
                        /// that Engine reads.
                        /// </summary>
                        private readonly List<IDbSettings.DbParameter> _additionalParameters;
                        /// <summary>
                        /// Liste weiterer DbParameter.
                        /// </summary>
                        public List<IDbSettings.DbParameter> AdditionalParameters => _additionalParameters;
                }

		#endregion

		#region fields and properties

		/// <summary>
		/// Settings passed to the constructor. OpenConnection reads Engine, Database and Password
		/// from them every time it builds a new connection.
		/// </summary>
		private readonly MDBSettings _dbSet;

		/// <summary>
		/// Select-all template that is filled with a table name. The brackets let names with spaces
		/// or reserved words through. GetDataTable, GetDataSet, UpdateDataTable and GetSchemaTable
		/// use it.
		/// </summary>
		private const string AcSelect = "SELECT * FROM [{0}]";
		/// <summary>
		/// Provider names written into the connection string. Jet is the default engine of a new
		/// MDBSettings.
		/// </summary>
		private const string JetProvider = "Microsoft.Jet.OLEDB.4.0";
                private const string AceProvider = "Microsoft.ACE.OLEDB.12.0";

                /// <summary>
                /// Column and key clauses that CreateTable writes first and last in every CREATE
                /// TABLE. They give each created table an autoincrement MAPINFO_ID column as its
                /// primary key.
                /// </summary>
                public const string UG_AUTOCOL = "[MAPINFO_ID] Autoincrement";
                public const string UG_INDEX = "CONSTRAINT [Index1] PRIMARY KEY ([MAPINFO_ID])";

                /// <summary>
                /// Konstruktor.
                /// </summary>
                /// <param name="mdbSettings">Einstellungen für den Access-Connector.</param>
                public Access(MDBSettings mdbSettings)
                {
                        // Stored as given. A null settings object is only noticed when
                        // OpenConnection first reads Engine from it.
                        _dbSet = mdbSettings;
                }

                /// <summary>
                /// Liefert die aktuellen Datenbankeinstellungen.
                /// </summary>
                public IDbSettings DbSet => _dbSet;

                /// <summary>
                /// The current local transaction, or null. While it is set, its Connection is the
                /// connection every method works on, unless an exclusive connection exists. Every
                /// command this class creates explicitly is given this transaction.
                /// </summary>
                private OleDbTransaction _transaction;

                 /// <summary>
                 /// True wenn eine Transaktion am DB-Connector ist, andernfalls false.
                 /// </summary>
                 public bool HasTransaction
                 {
                         // Used by BeginTransaction to allow only one open transaction per
                         // instance.
                         get { return _transaction.IsNotNull(); }
                 }

                /// <summary>
                /// Connection opened with Mode=Share Exclusive by OpenExclusiveConnection. While
                /// set, OpenConnection returns it to every caller and CloseConnection never closes
                /// it, so it stays open until CloseExclusiveConnection.
                /// </summary>
                private OleDbConnection _exclusiveConnection;

                /// <summary>
                /// True, wenn die Datenbank mit einem exklusiven Connector verbunden ist, andernfalls false.
                /// </summary>
                public bool HasExclusiveConnection
                {
                        get { return _exclusiveConnection.IsNotNull(); }
                }

                #endregion

		#region IDatabases

		/// <summary>
		/// Adapter for the generic IDatabase signature. Only plain text without parameters is run,
		/// through GetDataTable(tblName, cmdText). Parameters or TableDirect throw
		/// NotImplementedException, stored procedures throw NotSupportedException, and any other
		/// command type value returns null.
		/// </summary>
		public DataTable GetDataTable(string tblName, string cmdText, CommandType cmdTyp,
                                              List<IDatabase.DataParameter> @params)
                {
                        DataTable result;
                        switch (cmdTyp)
                        {
                                case CommandType.Text:
                                        // A null or empty parameter list counts as no parameters.
                                        // The tblName argument becomes the TableName of the
                                        // returned table.
                                        if (@params.IsNull() || @params.Count == 0)
                                                result = GetDataTable(tblName, cmdText);
                                        else
                                                throw new NotImplementedException("GetDataTable mit List(Of IDatabase.DataParameter) not implemented in MS Access.");
                                        break;
                                case CommandType.StoredProcedure:
                                        throw new NotSupportedException("StoredProcedure not supported in MS Access.");
                                case CommandType.TableDirect:
                                        throw new NotImplementedException("GetDataTable mit List(Of IDatabase.DataParameter) not implemented in MS Access.");
                                default:
                                        result = null;
                                        break;
                        }

                        return result;
                }

		/// <summary>
		/// Liefert die angegebene Tabelle.
		/// </summary>
		/// <param name="tableName">Name der Tabelle.</param>
		public DataTable GetDataTable(string tableName)
                {
                        // An empty query makes the two-argument overload select every row and
                        // column of the named table.
                        return GetDataTable(tableName, "");
                }

		/// <summary>
		/// Liefertdie als Ergebnis des SQL-Kommandos gelieferte Tabelle
		/// </summary>
		public DataTable GetDataTable(string tableName, string query)
                {
                        OleDbDataAdapter adapter = null;
                        OleDbConnection myDataConnection = null;
                        try
                        {
                                myDataConnection = this.OpenConnection();
                                // With no query, the statement is built from the table name; for
                                // example, tableName Orders gives SELECT * FROM [Orders].
                                if (query.IsEmpty())
                                        query = string.Format(Access.AcSelect, tableName);

                                adapter = new OleDbDataAdapter(query, myDataConnection);
                                // AddWithKey also loads primary key and column constraints into
                                // the result, so the table carries key information for lookups and
                                // later updates.
                                adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                                // OLE DB refuses to run a command on a connection with a pending
                                // local transaction unless the command carries that transaction.
                                // The current transaction, or null, is therefore always attached.
                                adapter.SelectCommand.Transaction = _transaction;

                                DataTable result = new DataTable();
                                // Init and load-data mode suspend notifications, index maintenance
                                // and constraint checks while Fill adds rows. EndLoadData turns
                                // constraints back on and throws if the loaded rows violate them.
                                result.BeginInit();
                                result.BeginLoadData();
                                adapter.Fill(result);
                                // The name comes from the argument, not from the query, so a
                                // custom query still yields a table named after tableName.
                                result.TableName = tableName;
                                result.EndLoadData();
                                result.EndInit();

                                return result;
                        }
                        catch (Exception ex)
                        {
                                Exception nex;
                                // Failures are rethrown with the SQL text appended to the message
                                // and the original exception as inner exception. The original
                                // exception object is thrown as is only while query is still
                                // empty, as when opening the connection fails before the default
                                // SELECT has been built.
                                if (string.IsNullOrEmpty(query))
                                        nex = ex;
                                else
                                        nex = new Exception(ex.Message + Environment.NewLine + query, ex);
                                throw nex;
                        }
                        finally
                        {
                                if (adapter.IsNotNull())
                                        adapter.Dispose();
                                // Runs on success and on failure. CloseConnection leaves the
                                // connection open while a transaction or an exclusive connection
                                // owns it.
                                this.CloseConnection(ref myDataConnection);
                        }
                }

		/// <summary>
		/// Führt das Sql-Kommando ohne Kontrollrückgabe aus.
		/// </summary>
		public int ExecuteNonQuery(string query)
                {
                        IDbCommand myDataCommand = null;
                        OleDbConnection myDataConnection = null;
                        try
                        {
                                myDataConnection = this.OpenConnection();
                                myDataCommand = myDataConnection.CreateCommand();
                                myDataCommand.CommandText = query;
                                // Same transaction rule as in GetDataTable: a command on a
                                // connection with a pending transaction must carry it.
                                myDataCommand.Transaction = _transaction;
                                myDataCommand.Prepare();
                                // Returns the affected-row count reported by the provider.
                                return myDataCommand.ExecuteNonQuery();
                        }
                        finally
                        {
                                if (myDataCommand.IsNotNull())
                                        myDataCommand.Dispose();
                                this.CloseConnection(ref myDataConnection);
                        }
                }

                /// <summary>
                /// Führt das Kommando des angegebenen Typs ohne Kontrollrückgabe aus.
                /// </summary>
                /// <param name="cmdText">Command text.</param>
                /// <param name="params">Liste von Parametern für das Command.</param>
                public int ExecuteNonQuery(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
                {
                        int result;
                        // Text runs through ExecuteNonQuery(query). A command type outside the
                        // enum's named values returns 0 without touching the database.
                        switch (cmdTyp)
                        {
                                case CommandType.Text:
                                        result = ExecuteNonQuery(cmdText);
                                        break;
                                case CommandType.StoredProcedure:
                                        throw new NotSupportedException("StoredProcedure wird in MS Access nicht unterstützt.");
                                case CommandType.TableDirect:
                                        throw new NotImplementedException("Typ=TableDirect still not implemented.");
                                default:
                                        result = 0;
                                        break;
                        }

                        return result;
                }

		/// <summary>
		/// Führt das angegebene Sql-Kommando aus und liefert den ersten Spaltenwert (scalar).
		/// </summary>
		public object ExecuteScalar(string query)
                {
                        IDbCommand myDataCommand = null;
                        OleDbConnection myDataConnection = null;
                        try
                        {
                                myDataConnection = this.OpenConnection();
                                myDataCommand = myDataConnection.CreateCommand();
                                myDataCommand.CommandText = query;
                                myDataCommand.Transaction = _transaction;

                                // Returns the first column of the first row. It returns null when
                                // the query yields no rows and DBNull.Value when that field is
                                // null in the database.
                                return myDataCommand.ExecuteScalar();
                        }
                        finally
                        {
                                if (myDataCommand.IsNotNull())
                                        myDataCommand.Dispose();

                                this.CloseConnection(ref myDataConnection);
                        }
                }

                public object ExecuteScalar(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
                {
                        object result;

                        // Same dispatch as the ExecuteNonQuery overload, but an unknown command
                        // type returns null.
                        switch (cmdTyp)
                        {
                                case CommandType.Text:
                                        result = ExecuteScalar(cmdText);
                                        break;
                                case CommandType.StoredProcedure:
                                        throw new NotSupportedException("StoredProcedure wird in MS Access nicht unterstützt.");
                                case CommandType.TableDirect:
                                        throw new NotImplementedException("Typ=TableDirect still not implemented.");
                                default:
                                        result = null;
                                        break;
                        }

                        return result;
                }

		/// <summary>
		/// Liefert alle Tabellen der Datenbank in einem DataSet zurück
		/// </summary>
		public DataSet GetDataSet()
                {
                        OleDbDataAdapter adapter = null;
                        OleDbConnection myDataConnection = null;

                        try
                        {
                                myDataConnection = this.OpenConnection();

                                // Table names come from the TABLE-only schema listing in
                                // GetTableList. Views and system tables are therefore not loaded
                                // into the set.
                                var tblList = this.GetTableList();
                                // A database without user tables returns null rather than an empty
                                // DataSet.
                                if (tblList.Count > 0)
                                {
                                        var result = new DataSet();
                                        result.BeginInit();

                                        foreach (var tblName in tblList)
                                        {
                                                var table = new DataTable();

                                                table.BeginInit();
                                                table.BeginLoadData();
                                                // The table is named before filling so that each
                                                // table in the DataSet keeps its database name. Each
                                                // is loaded in full with SELECT * and its key
                                                // information.
                                                table.TableName = tblName;
                                                var query = string.Format(Access.AcSelect, tblName);
                                                adapter = new OleDbDataAdapter(query, myDataConnection);
                                                adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                                                adapter.SelectCommand.Transaction = _transaction;
                                                adapter.Fill(table);

                                                // The table is added to the set while still in load
                                                // mode. The following EndLoadData applies its
                                                // constraints and throws if they are violated.
                                                result.Tables.Add(table);

                                                table.EndLoadData();
                                                table.EndInit();
                                        }

                                        result.EndInit();

                                        return result;
                                }

                                return null;
                        }
                        finally
                        {
                                if (adapter.IsNotNull())
                                        adapter.Dispose();
                                this.CloseConnection(ref myDataConnection);
                        }
                }

		/// <summary>
                 /// Update des übergebenen DataSets.
                 /// </summary>
                 public bool UpdateDataSet(DataSet ds)
                 {
                         OleDbCommandBuilder cmdBuilder = null;
                         OleDbDataAdapter dataAdapter = null;
                         OleDbConnection myDataConnection = null;

                         try
                         {
                                 // Opened for the whole update. Outside a transaction or exclusive
                                 // connection, each UpdateDataTable call still opens and closes
                                 // its own connection, so the tables are written as separate units
                                 // unless BeginTransaction was called first.
                                 myDataConnection = this.OpenConnection();

                                 // Update parent tables first.
                                 foreach (DataRelation dataRelation in ds.Relations)
                                 {
                                         // For each relation the parent is written before the
                                         // child, so inserted child rows find their parent keys
                                         // already stored. A table in several relations is passed
                                         // again, but after its first AcceptChanges it has nothing
                                         // left to write.
                                         this.UpdateDataTable(dataRelation.ParentTable);
                                         // update child tables.
                                         this.UpdateDataTable(dataRelation.ChildTable);
                                 }

                                 // Update constraints or tables not part of a relation.
                                 if (ds.GetChanges().IsNotNull())
                                 {
                                         foreach (DataTable dataTable in ds.Tables)
                                                 this.UpdateDataTable(dataTable);
                                 }

                                 // True whenever no exception occurs. Failures in the adapter
                                 // surface as exceptions, never as false.
                                 return true;
                         }
                         finally
                         {
                                 if (dataAdapter.IsNotNull())
                                         dataAdapter.Dispose();

                                 if (cmdBuilder.IsNotNull())
                                         cmdBuilder.Dispose();

                                 this.CloseConnection(ref myDataConnection);
                         }
                 }

		/// <summary>
                 /// Update der übergebenen DataTable.
                 /// </summary>
                 public bool UpdateDataTable(DataTable dt)
                 {
                         OleDbCommandBuilder cmdBuilder = null;
                         OleDbDataAdapter dataAdapter = null;
                         OleDbConnection myDataConnection = null;

                         try
                         {
                                 // OleDbCommandBuilder derives the INSERT, UPDATE and DELETE
                                 // commands from this SELECT *. The TableName of dt must therefore
                                 // name a database table, and generating UPDATE or DELETE needs a
                                 // primary key in that table.
                                 var selectStatement = string.Format(Access.AcSelect, dt.TableName);
                                 myDataConnection = this.OpenConnection();

                                 dataAdapter = new OleDbDataAdapter(selectStatement, myDataConnection);
                                 dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                                 dataAdapter.SelectCommand.Transaction = _transaction;
                                 cmdBuilder = new OleDbCommandBuilder(dataAdapter);
                                 // Bracket quoting makes the generated commands wrap table and
                                 // column names, so names with spaces or reserved words also work.
                                 cmdBuilder.QuotePrefix = "[";
                                 cmdBuilder.QuoteSuffix = "]";
                                 dt.EndInit();
                                 // Sends each added, modified and deleted row of dt through the
                                 // generated commands, on the same connection and transaction as
                                 // the SELECT.
                                 dataAdapter.Update(dt);
                                 // Marks every row unchanged, so the GetChanges check in
                                 // UpdateDataSet and any later call find nothing pending for this
                                 // table.
                                 dt.AcceptChanges();

                                 return true;
                         }
                         finally
                         {
                                 if (dataAdapter.IsNotNull())
                                         dataAdapter.Dispose();

                                 if (cmdBuilder.IsNotNull())
                                         cmdBuilder.Dispose();

                                 this.CloseConnection(ref myDataConnection);
                         }
                 }

		/// <summary>
		/// Liefert die Tabellenliste der Datenbank.
		/// </summary>
		public List<string> GetTableList()
                {
                        OleDbConnection con = null;
                        try
                        {
                                con = OpenConnection();
                                // The restriction array filters by catalog, schema, table name and
                                // table type. Only the fourth is set, to TABLE, so views and
                                // system tables are left out.
                                System.Data.DataTable tbls = con.GetOleDbSchemaTable(
                                                System.Data.OleDb.OleDbSchemaGuid.Tables,
                                                new object[] { null, null, null, "TABLE" });

                                tbls.DefaultView.Sort = "TABLE_NAME";
                                // Materialized with ToList before the finally block closes the
                                // connection, giving one name per schema row.
                                return tbls.AsEnumerable().
                                        Select(rec => rec.GetString("TABLE_NAME")).ToList();
                        }
                        finally
                        {
                                this.CloseConnection(ref con);
                        }
                }

		/// <summary>
		/// Prüft, ob die angegebene Tabelle vorhanden ist.
		/// </summary>
		public bool TableExists(string tableName, string schema = "")
                {
                        OleDbConnection con = null;
                        try
                        {
                                con = this.OpenConnection();
                                DataTable tbls = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables,
                                                            new object[] { null, null, null, "TABLE" });
                                tbls.DefaultView.Sort = "TABLE_NAME";
                                // True as soon as any TABLE_NAME of the TABLE-only listing matches
                                // tableName under IsEqual.
                                return tbls.AsEnumerable().Any(rec => StringExtensions.IsEqual(tableName, rec.GetString("TABLE_NAME")));
                        }
                        finally
                        {
                                this.CloseConnection(ref con);
                        }
                }

		/// <summary>
		/// Ruft die Schema Information einer angegebenen Tabelle ab.
		/// </summary>
		public DataTable GetSchemaTable(string tableName, string schema = "")
                {
                        IDbCommand myReportSelectCommand = null;
                        IDataReader dataReader = null;
                        OleDbConnection myDataConnection = null;
                        try
                        {
                                myDataConnection = this.OpenConnection();
                                myReportSelectCommand = myDataConnection.CreateCommand();
                                myReportSelectCommand.CommandText = string.Format(Access.AcSelect, tableName);
                                myReportSelectCommand.Transaction = _transaction;
                                // SchemaOnly runs the SELECT * only for its column metadata and
                                // returns no rows. The result has one row per column with fields
                                // such as ColumnName, DataType, AllowDBNull, ColumnSize,
                                // NumericPrecision and NumericScale, which GetColumnDataType and
                                // GetTableInfo read. A missing table makes ExecuteReader throw.
                                dataReader = myReportSelectCommand.ExecuteReader(
                                                CommandBehavior.SchemaOnly);

                                var result = dataReader.GetSchemaTable();
                                // Closed before returning. The finally block closes the reader
                                // only if it is still open, as after an exception, and disposes it
                                // in either case.
                                dataReader.Close();

                                return result;
                        }
                        finally
                        {
                                if (dataReader.IsNotNull())
                                {
                                        if (!dataReader.IsClosed)
                                                dataReader.Close();

                                        dataReader.Dispose();
                                }

                                if (myReportSelectCommand.IsNotNull())
                                        myReportSelectCommand.Dispose();

                                this.CloseConnection(ref myDataConnection);
                        }
                }

                /// <summary>
                /// Liefert die Datenbankobjekte mittels yield-Anweisung.
                /// </summary>
                public IEnumerable<object> GetEnumerable(string query)
                {
                        var dbobj = this;
                        IDataReader dataReader = null;
                        OleDbConnection myDataConnection = null;
                        try
                        {
                                // Iterator method: nothing runs until enumeration starts. The
                                // connection opens on the first MoveNext. The finally block runs
                                // when enumeration ends or the enumerator is disposed, so a caller
                                // that stops early must dispose the enumerator, as foreach does,
                                // to release the reader and connection.
                                myDataConnection = dbobj.OpenConnection();
                                var myReportSelectCommand = new OleDbCommand(query, myDataConnection, dbobj._transaction);
                                dataReader = myReportSelectCommand.ExecuteReader();

                                while (dataReader.Read())
                                {
                                        // Rows whose first column is DBNull are skipped, so the
                                        // sequence can be shorter than the row count. Only column
                                        // 0 is returned, in its provider type.
                                        if (!dataReader.IsDBNull(0))
                                                yield return dataReader[0];
                                }
                        }
                        finally
                        {
                                if (dataReader.IsNotNull())
                                {
                                        if (!dataReader.IsClosed)
                                                dataReader.Close();

                                        dataReader.Dispose();
                                }

                                dbobj.CloseConnection(ref myDataConnection);
                        }
                }

		/// <summary>
		/// Gibt die Liste des ersten Feldes als String-Liste zurück.
		/// </summary>
		public List<string> GetList(string query)
                {
                        IDataReader dataReader = null;
                        OleDbConnection myDataConnection = null;

                        try
                        {
                                myDataConnection = OpenConnection();

                                // Works like GetEnumerable but reads eagerly into a list, so the
                                // reader and connection are released before the method returns.
                                var myReportSelectCommand = new OleDbCommand(query, myDataConnection, _transaction);
                                dataReader = myReportSelectCommand.ExecuteReader();
                                var dataValues = new List<string>();

                                while (dataReader.Read())
                                {
                                        // Null first-column values are skipped and the others are
                                        // converted with ToString, so numbers and dates are
                                        // formatted by the current culture.
                                        if (!dataReader.IsDBNull(0))
                                                dataValues.Add(dataReader[0].ToString());
                                }

                                return dataValues;
                        }
                        finally
                        {
                                if (dataReader.IsNotNull())
                                {
                                        if (!dataReader.IsClosed)
                                                dataReader.Close();

                                        dataReader.Dispose();
                                }

                                CloseConnection(ref myDataConnection);
                        }
                }

                /// <summary>
                /// Gibt die Liste des ersten Feldes als String-Liste zurück.
                /// </summary>
                /// <param name="params">Liste von Parametern.</param>
                /// <param name="cmdText">Command text.</param>
                public List<string> GetList(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
                {
                        List<string> result;

                        // Same dispatch as the ExecuteScalar overload; an unknown command type
                        // returns null rather than an empty list.
                        switch (cmdTyp)
                        {
                                case CommandType.Text:
                                        result = GetList(cmdText);
                                        break;
                                case CommandType.StoredProcedure:
                                        throw new NotSupportedException("StoredProcedure wird in MS Access nicht unterstützt.");
                                case CommandType.TableDirect:
                                        throw new NotImplementedException("Typ=TableDirect still not implemented.");
                                default:
                                        result = null;
                                        break;
                        }

                        return result;
                }

		/// <summary>
		/// Gibt den Typnamen einer Column zurück.
		/// </summary>
		public string GetColumnDataType(string tabName, string colName, string schema = "")
                {
                        var schemaTable = GetSchemaTable(tabName, schema);
                        // Filters the schema rows by column name. Single quotes are doubled, so a
                        // name like it's becomes 'it''s' inside the filter expression.
                        schemaTable.DefaultView.RowFilter = string.Format("ColumnName = '{0}'", colName == null ? colName : colName.Replace("'", "''"));
                        // The DataType field holds a System.Type, and its FullName, such as
                        // System.Int32, is what CreateSqlValue switches on. When no column
                        // matches, the view is empty and indexing row 0 throws.
                        return ((Type)schemaTable.DefaultView[0]["DataType"]).FullName;
                }

		/// <summary>
		/// Hochkomma in Sql-Statements handeln
		/// </summary>
		public string HQ(string value)
                {
                        // Wraps the value in single quotes and doubles any inner ones: it's
                        // becomes 'it''s'.
                        return string.Format("'{0}'", value.Replace("'", "''"));
                }

		/// <summary>
		/// Liefert den übergebenen Wert als Datum im Sql-Kommando
		/// </summary>
		/// <param name="value">String representation des Datumswertes.</param>
		/// <returns>Datum im Sql Format zur Übergabe aus dem SQl Kommando.</returns>
		public string HandleDate(string value)
                {
                        try
                        {
                                var dt = Conversions.ToDate(value);
                                // The input is parsed by Conversions.ToDate, then written as an
                                // Access date literal in month/day/year order whatever the
                                // culture; a date with month 3, day 5 and year Y gives #3/5/Y#.
                                return string.Format("#{0}/{1}/{2}#", dt.Month, dt.Day, dt.Year);
                        }
                        catch (Exception)
                        {
                                // Any value that cannot be converted to a date yields the literal
                                // 0 instead of an exception.
                                return "0";
                        }
                }

		/// <summary>
		/// Behandelt den Übergebenen Spaltennamen (Falls notwendig auch einklammern)
		/// </summary>
		public string HandleColumnName(string value)
                {
                        // Returns the name unchanged. The brackets around names elsewhere in this
                        // class are written directly into the SQL strings.
                        return value;
                }

		/// <summary>
		/// Erstellt einen Sql-Wert aus dem angegebenen String.
		/// </summary>
		public string CreateSqlValue(string tabName, string colName, string val)
                {
                        // Looks up the column type on every call, which opens a connection and
                        // runs a schema query each time.
                        string datTyp = GetColumnDataType(tabName, colName);
                        switch (datTyp)
                        {
                                case "System.String":
                                case "System.Char":
                                        return HQ(val);
                                case "System.Single":
                                case "System.Decimal":
                                case "System.Byte":
                                case "System.Int16":
                                case "System.Int32":
                                case "System.Int64":
                                case "System.Double":
                                        // Numeric strings go through Double for integer and
                                        // floating-point columns alike. If the current culture
                                        // writes 1.5 as 1,5, the comma is replaced so the SQL
                                        // literal reads 1.5. Non-numeric input becomes 0.
                                        if (StringExtensions.IsNumeric(val))
                                                return Conversions.ToDouble(val).ToString().Replace(",", ".");
                                        return "0";
                                case "System.Boolean":
                                        // Produces True or False, which Access SQL accepts as
                                        // boolean literals.
                                        return Conversions.ToBoolean(val).ToString();
                                case "System.DateTime":
                                        return HandleDate(val);
                                default:
                                        // Any other type, such as a binary column, throws with the
                                        // type name in the message.
                                        throw new Exception($"Unbekannter Datentyp {datTyp}!");
                        }
                }

                /// <summary>
                /// Öffnet die Datenbankverbinung exklusiv.
                /// </summary>
                /// <remarks>Diese sollte vor Aktionen wie Verdichten durchgeführt werden, welche die Datenbank exklusiv verlangen.</remarks>
                public void OpenExclusiveConnection()
                {
                        // Ordering rule: the exclusive connection must be opened before any
                        // transaction, because BeginTransaction then runs on it. This guard and
                        // the next one throw if either is already present.
                        if (_transaction.IsNotNull())
                                throw new Exception("Die Datenbank ist bereits für eine Transaktion geöffnet!");

                        if (_exclusiveConnection.IsNotNull())
                                throw new Exception("Die Datenbank ist bereits exklusiv geöffnet!");

                        // Goes through OpenConnection(true), which adds Mode=Share Exclusive. The
                        // field is still null at this point, so a new connection is built rather
                        // than an existing one returned.
                        _exclusiveConnection = OpenConnection(true);
                }

                /// <summary>
                /// Liefert eine Datenbankverbindung, Notwendigkeit prüfend.
                /// </summary>
                private OleDbConnection OpenConnection()
                {
                        // Shared mode; every method except OpenExclusiveConnection obtains its
                        // connection through this overload.
                        return OpenConnection(false);
                }

                /// <summary>
                /// Liefert eine Datenbankverbindung, Notwendigkeit prüfend, exklusiv oder geteilt.
                /// </summary>
                /// <param name="exclusive">True, wenn die Verbindung exklusiv geöffnet werden soll, andernfalls false.</param>
                private OleDbConnection OpenConnection(bool exclusive)
                {
                        // Priority: the exclusive connection comes first, then the transaction's
                        // connection. Only when neither exists is a new connection opened, and
                        // only then does the exclusive flag matter.
                        if (_exclusiveConnection.IsNotNull())
                                return _exclusiveConnection;

                        if (_transaction.IsNull())
		{
			// Joins Provider, Data Source, the optional password clause and the optional exclusive
			// clause. With ACE selected, no password and exclusive true, the result is
			// Provider=Microsoft.ACE.OLEDB.12.0;Data Source= followed by the Database path and
			// ;Mode=Share Exclusive;.
			var connStr = string.Format("Provider={0};Data Source={1};{2}{3}", 
			                            _dbSet.Engine, 
			                            _dbSet.Database,
			                            _dbSet.Password.IsNotEmpty() ? string.Format("Jet OLEDB:Database Password={0};", _dbSet.Password) : "",
			                            exclusive ? "Mode=Share Exclusive;" : "" );

                                var result = new OleDbConnection(connStr);
                                // Returned already open. The caller passes it to CloseConnection
                                // when done.
                                result.Open();
                                return result;
                        }

                        return _transaction.Connection;
                }

                /// <summary>
                /// Schließt die exklusive DB-Verbindung.
                /// </summary>
                public void CloseExclusiveConnection()
                {
                        // Any transaction that exists while the exclusive connection is open was
                        // begun on it, so closing is refused until that transaction is committed
                        // or rolled back.
                        if (_transaction.IsNotNull())
                                throw new Exception("Der Datenbankverbindung ist noch eine offene Transaktion zugeordnet");

                        if (_exclusiveConnection.IsNotNull())
                        {
                                if (_exclusiveConnection.State == ConnectionState.Open)
                                        _exclusiveConnection.Close();

                                // Cleared so that the next OpenConnection builds a fresh shared
                                // connection. Without an exclusive connection, this method does
                                // nothing.
                                _exclusiveConnection = null;
                        }
                }

                /// <summary>
                /// Schließt eine Datenbankverbindung, außer diese ist einer aktuellen Transaktion zugeordnet.
                /// </summary>
                private void CloseConnection(ref OleDbConnection con)
                {
                        // Closes the connection and nulls the caller's variable only when neither
                        // a transaction nor an exclusive connection exists. Otherwise the passed
                        // connection is that shared one and stays open for the next call. The ref
                        // parameter is what lets it clear the caller's local.
                        if (!(_transaction.IsNotNull() || _exclusiveConnection.IsNotNull()) && con.IsNotNull())
                        {
                                if (con.State == ConnectionState.Open)
                                        con.Close();

                                con = null;
                        }
                }

		/// <summary>
		/// Prüft die Datenbankverbindung.
		/// </summary>
		public void ConnectionTest()
                {
                        OleDbConnection con = null;

                        try
                        {
                                // A failure to open, for example through a wrong path, provider or
                                // password, propagates as the exception. Success leaves nothing
                                // open unless a transaction or exclusive connection was already
                                // held.
                                con = this.OpenConnection();
                        }
                        finally
                        {
                                if (con.IsNotNull())
                                        CloseConnection(ref con);
                        }
                }

		/// <summary>
		/// Startet eine Transaktion.
		/// </summary>
		public void BeginTransaction()
                {
                        if (HasTransaction)
                                throw new NotSupportedException("Das DataBase-Objekt besitzt bereits eine Transaktion!");

                        // Uses the exclusive connection if one is open, otherwise a new shared
                        // one. That connection is not closed here; it stays with the transaction
                        // until commit or rollback, which is why CloseConnection skips closing
                        // while the transaction is set.
                        OleDbConnection con = OpenConnection();
                        _transaction = con.BeginTransaction();
                }

		/// <summary>
		/// Stopt und beendet eine Transaktion.
		/// </summary>
		public void CommitTransaction()
                {
                        // Without a transaction this does nothing.
                        if (_transaction.IsNotNull())
                        {
                                // The connection is closed, unless it is the exclusive connection,
                                // and the field cleared after commit, so later calls open fresh
                                // connections again. Rollback below follows the same order.
                                // The transaction no longer reports its connection after the commit.
                                var con = _transaction.Connection;
                                _transaction.Commit();

                                if (con.IsNotNull() && con != _exclusiveConnection)
                                {
                                        if (con.State == ConnectionState.Open)
                                                con.Close();
                                }

                                _transaction = null;
                        }
                }

		/// <summary>
		/// Stopt und bricht eine Transaktion ab.
		/// </summary>
		public void RollbackTransaction()
                {
                        // Without a transaction this does nothing.
                        if (_transaction.IsNotNull())
                        {
                                var con = _transaction.Connection;
                                _transaction.Rollback();

                                if (con.IsNotNull() && con != _exclusiveConnection)
                                {
                                        if (con.State == ConnectionState.Open)
                                                con.Close();
                                }

                                // After the rollback, the next call opens a fresh shared
                                // connection again, or keeps using the exclusive one if it is
                                // still open.
                                _transaction = null;
                        }
                }

                #endregion

		#region DB-Manager Functions

		/// <summary>
		/// Fügt eine Column zur angegebenen Tabelle hinzu.
		/// </summary>
		public void AddColumn(string tableName, IColumnInfo columnInfo, string schema = "")
                {
                        // Appends the clause from GetColumnCommand; for example, a Double column
                        // Price without default value gives ADD COLUMN [Price]DOUBLE DEFAULT 0.
                        var sql = $"ALTER TABLE [{tableName}] ADD COLUMN {GetColumnCommand(columnInfo)}";
                        ExecuteNonQuery(sql);
                }

		/// <summary>
		/// Ändert eine angegebene Spalte in der Tabelle
		/// </summary>
		public void AlterColumn(string tableName, IColumnInfo columnInfo, string schema = "")
                {
                        // Uses the same column clause, so the DEFAULT part is sent with ALTER
                        // COLUMN as well.
                        var sql = $"ALTER TABLE [{tableName}] ALTER COLUMN {GetColumnCommand(columnInfo)}";
                        ExecuteNonQuery(sql);
                }

		/// <summary>
		/// Erstellt eine neue Datenbank mit dem angegebenen Namen (einschließlich des Pfades)
		/// </summary>
		public void CreateDataBase(string dataBaseName)
                {
                        throw new NotImplementedException("CreateDataBase");
                }

		/// <summary>
		/// Erstellt einen neuen Index zur in den Parametern angegebenen Tabelle.
		/// </summary>
		public void CreateIndex(IIndexInfo idxInfo)
                {
                        throw new NotImplementedException("CreateIndex");
                }

		/// <summary>
		/// Erstellt eine RelationShip zwischen den in den Parametern angegebenen Tabellen.
		/// </summary>
		public void CreateRelationShip(IRelationShipInfo relInfo)
                {
                        throw new NotImplementedException("CreateRelationShip");
                }

		/// <summary>
		/// Erstellt eine neue Tabelle zu den angegebenen Parametern.
		/// </summary>
		public void CreateTable(ITableInfo tabInfo)
                {
                        var sb = new StringBuilder();
                        // Builds a single statement: the MAPINFO_ID autoincrement column, each
                        // non-geometry column, then the primary key constraint. Two Int32 columns
                        // A and B give CREATE TABLE [T] ([MAPINFO_ID] Autoincrement, [A]LONG
                        // DEFAULT 0, [B]LONG DEFAULT 0, CONSTRAINT [Index1] PRIMARY KEY
                        // ([MAPINFO_ID]));
                        sb.AppendFormat("CREATE TABLE [{0}] (", tabInfo.TableName);
                        sb.AppendFormat("{0}, ", UG_AUTOCOL);

                        foreach (var colInfo in tabInfo.ColumnInfos)
                        {
                                // Columns whose lower-cased type name appears in
                                // DataTypeNames.GeometryTypeFullNames are left out. The constraint
                                // clause appended last follows the trailing comma of the column
                                // list.
                                if (!DataTypeNames.GeometryTypeFullNames.Contains(colInfo.DataTypeFullName.ToLower()))
                                {
                                        sb.Append(GetColumnCommand(colInfo));
                                        sb.Append(", ");
                                }
                        }

                        sb.AppendFormat("{0});", UG_INDEX);

                        ExecuteNonQuery(sb.ToString());
                }

		/// <summary>
		///  Erstellt einen neuen Trigger zu den angegebenen Parametern.
		/// </summary>
		public void CreateTrigger(ITriggerInfo trigInfo)
                {
                        // Throws NotSupportedException for every input.
                        throw new NotSupportedException("CreateTrigger is not Supported by Access!");
                }

		/// <summary>
		/// Erstellt eine neue View zu den angegebenen Parametern.
		/// </summary>
		public void CreateView(IViewInfo viewInfo)
                {
                        // ViewSql is inserted unchanged after AS, so it must already be valid
                        // Access SQL.
                        var query = $"CREATE View [{viewInfo.ViewName}] AS {viewInfo.ViewSql}";
                        ExecuteNonQuery(query);
                }

		/// <summary>
		/// Prüft, ob diie angebene Datenbank schon vorhanden ist.
		/// </summary>
		public bool DataBaseExists(string dataBaseName)
                {
                        // Throws for every input, so callers cannot test for the database file
                        // through this connector.
                        throw new NotSupportedException("DataBaseExists is not Supported by Access!");
                }

		/// <summary>
		/// Löscht den unter den Parametern angegebenen Index
		/// </summary>
		public void DropIndex(IIndexInfo idxInfo)
                {
                        // Runs only when the info is present, lists at least one column and names
                        // both the index and the table; otherwise it returns silently. Index and
                        // table names are written without brackets here.
                        if (idxInfo.IsNotNull() && idxInfo.ColumnInfos.Count != 0 && !string.IsNullOrEmpty(idxInfo.IndexName) && !string.IsNullOrEmpty(idxInfo.TableName))
                        {
                                var query = $"DROP INDEX {idxInfo.IndexName} on {idxInfo.TableName}";
                                // ExecuteScalar runs the DDL statement and its return value is
                                // discarded.
                                ExecuteScalar(query);
                        }
                }

		/// <summary>
                /// Löscht die unter den Parametern angegebene Relationship.
                /// </summary>
                public void DropRelationShip(IRelationShipInfo relInfo)
                {
                        throw new NotImplementedException("DropRelationShip");
                }


                /// <summary>
                /// Löscht alle für eine Tabelle angegebenen RelationShips.
                /// </summary>
                public void DropRelationShip(List<IRelationShipInfo> relInfos)
                {
                        throw new NotImplementedException("DropRelationShip");
                }

		/// <summary>
		/// Löscht den unter den Parametern angegebenen Trigger.
		/// </summary>
		public void DropTrigger(ITriggerInfo trigInfo)
                {
                        throw new NotImplementedException("DropTrigger");
                }

		/// <summary>
		/// Löscht unter den Parametern angebene View.
		/// </summary>
		public void DropView(IViewInfo viewInfo)
                {
                        throw new NotImplementedException("DropView");
                }

		/// <summary>
		/// Löscht die angegebene Tabelle.
		/// </summary>
		public void DropTable(string tableName, string schema = "")
                {
                        throw new NotImplementedException("DropTable ist für Access nicht implementiert!");
                }

		/// <summary>
		/// Liefert die Liste der Primary-Keys für die angegebene Tabelle.
		/// </summary>
		public List<string> GetPrimaryKeyColumnNames(string tableName, string schema = "")
                {
                        throw new NotImplementedException("GetPrimaryKeyColumnNames");
                }

		/// <summary>
		/// Liefert die Columns des Primärindexes als String-Liste.
		/// </summary>
		public List<string> GetPrimaryKeyColumnNames(IIndexInfo idxInfo)
                {
                        throw new NotImplementedException("GetPrimaryKeyColumnNames");
                }

                /// <summary>
                /// Liefert die Info-Parameter für die angegebene Tabelle.
                /// </summary>
                public ITableInfo GetTableInfo(string tableName, string schema = "")
                {
                        // Builds the info from the column metadata returned by GetSchemaTable, one
                        // ColumnInfo per metadata row.
                        var tblSch = GetSchemaTable(tableName, schema);
                        if (tblSch.IsNull())
                                return null;

                        var result = new DataTools.TableInfo();
                        result.TableName = tableName;

                        var i = 0;
                        foreach (DataRow rec in tblSch.Rows)
                        {
                                var colInfo = new DataTools.ColumnInfo();

                                colInfo.ColumnName = rec.GetString("ColumnName");
                                colInfo.AllowNull = rec.GetBoolean("AllowDBNull");
                                colInfo.ColumnSize = rec.GetInt32("ColumnSize");
                                colInfo.DataTypeFullName = rec.GetString("DataType");
                                // Position is the zero-based order of the metadata rows, which
                                // follows the column order of SELECT *.
                                colInfo.Position = i;
                                // For decimal columns, ColumnSize is replaced by the precision and
                                // ColumnDecimalPlaces is set from the scale, matching how
                                // GetColumnCommand writes decimal (size, places). Precision 10 and
                                // scale 2 thus come back as decimal (10, 2).
                                if (colInfo.DataTypeFullName == typeof(decimal).FullName)
                                {
                                        colInfo.ColumnSize = rec.GetInt32("NumericPrecision");
                                        colInfo.ColumnDecimalPlaces = rec.GetInt32("NumericScale");
                                }

                                result.ColumnInfos.Add(colInfo);
                                i++;
                        }

                        return result;
                }

		/// <summary>
		/// Prüft, ob der angegebene Index bereits vorhanden ist.
		/// </summary>
		public bool IndexExists(IIndexInfo idxInfo)
                {
                        // Reports true without querying for a null info, a null table name or the
                        // table GSysVersion.
                        if (idxInfo.IsNull() || idxInfo.TableName.IsNull() || idxInfo.TableName == "GSysVersion")
                                return true;

                        throw new NotImplementedException("IndexExists");
                }

		/// <summary>
		/// Prüft, ob die angegebene RelationShip besteht.
		/// </summary>
		public bool RelationShipExists(IRelationShipInfo relInfo)
                {
                        throw new NotImplementedException("RelationShipExists");
                }

		/// <summary>
		/// Löscht die angegebene Column.
		/// </summary>
		public void DropColumn(string tableName, string columnName, string schema = "")
                {
                        // Both names are bracketed, e.g. ALTER TABLE [T] DROP COLUMN [Old Name].
                        var sql = $"ALTER TABLE [{tableName}] DROP COLUMN [{columnName}]";
                        ExecuteNonQuery(sql);
                }

                private string GetColumnCommand(IColumnInfo columnInfo)
                {
                        // Incomplete info, meaning null, no column name or no type name, yields an
                        // empty clause rather than an exception.
                        if (columnInfo.IsNull() || string.IsNullOrEmpty(columnInfo.ColumnName) || string.IsNullOrEmpty(columnInfo.DataTypeFullName))
                                return "";

                        var result = new StringBuilder();
                        result.AppendFormat("[{0}]", columnInfo.ColumnName);
                        switch (columnInfo.DataTypeFullName)
                        {
                                case "System.String":
                                        // Sizes up to 255 map to TEXT with Unicode compression,
                                        // and a size of 0 also takes this branch; size 50 gives
                                        // [Name]TEXT(50) WITH COMPRESSION. Larger sizes become
                                        // MEMO.
                                        if (columnInfo.ColumnSize <= 255)
                                                result.AppendFormat("TEXT({0}) WITH COMPRESSION", columnInfo.ColumnSize);
                                        else
                                                result.Append("MEMO");
                                        break;

                                case "System.DateTime":
                                        result.Append("datetime");
                                        break;

                                case "System.Double":
                                        result.Append("DOUBLE");
                                        break;

                                case "System.Decimal":
                                        // Size and decimal places become precision and scale; size
                                        // 10 with 2 places gives [Amount]decimal (10, 2) DEFAULT 0
                                        // when no default value is set.
                                        result.AppendFormat("decimal ({0}, {1})", columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces);
                                        break;

                                case "System.Boolean":
                                        result.Append("BIT");
                                        break;

                                case "System.Byte":
                                        result.Append("BYTE");
                                        break;

                                case "System.Int16":
                                        result.Append("smallint");
                                        break;

                                case "System.Int32":
                                        result.Append("LONG");
                                        break;

                                // Int64 maps to LONG, the same type as Int32.
                                case "System.Int64":
                                        result.Append("LONG");
                                        break;

                                case "System.Single":
                                        result.Append("SINGLE");
                                        break;

                                default:
                                        // Any other type name aborts the whole statement,
                                        // including columns that CreateTable did not filter out as
                                        // geometry.
                                        throw new NotSupportedException("CreateTable DataType: " + columnInfo.DataTypeFullName);
                        }

                        // Every type except String and DateTime gets a DEFAULT clause: 0 when
                        // DefaultValue is null, otherwise the value's text unchanged. A Boolean
                        // column Flag thus gives [Flag]BIT DEFAULT 0.
                        if (columnInfo.DataTypeFullName != typeof(string).FullName &&
                            columnInfo.DataTypeFullName != typeof(DateTime).FullName)
                        {
                                if (columnInfo.DefaultValue.IsNull())
                                        result.Append(" DEFAULT 0");
                                else
                                        result.AppendFormat(" DEFAULT {0}", columnInfo.DefaultValue);
                        }

                        return result.ToString();
                }

		/// <summary>
		/// Erstellt eine neue Store Procedure.
		/// </summary>
		public void CreateStoredProcedure(IStoredProcedureInfo procInfo)
                {
                        // Throws NotSupportedException for every input, like the StoredProcedure
                        // branches of the command-type overloads.
                        throw new NotSupportedException("StoredProcedures not supported in MS Access.");
                }

		/// <summary>
		/// Löscht eine Store Procedure
		/// </summary>
		public void DropStoredProcedure(IStoredProcedureInfo procInfo)
                {
                        throw new NotSupportedException("StoredProcedures not supported in MS Access.");
                }

		/// <summary>
		/// Erstellt eine neue Funktion.
		/// </summary>
		public void CreateFunction(IFunctionInfo info)
                {
                        // Function creation and removal both throw NotSupportedException for every
                        // input.
                        throw new NotSupportedException("Functions not supported in MS Access.");
                }

		/// <summary>
		/// Löscht eine Funktion.
		/// </summary>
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

		public string GetTableTypeDescription(string tableName, string schema = "")
                {
                        throw new NotImplementedException();
                }

                public string GetTableSize(string tableName, string schema = "")
                {
                        throw new NotImplementedException();
                }

                /// <summary>
                /// Liste der Tabellen inkl. Information über Spalten und Indexe.
                /// </summary>
                public IEnumerable<ITable> GetTables(string schema = "")
                {
                        OleDbConnection con = null;
                        try
                        {
                                con = OpenConnection();
                                // Same TABLE-only listing as GetTableList, so views and system
                                // tables are not included.
                                var tbls = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables,
                                                                           new object[] { null, null, null, "TABLE" });
                                tbls.DefaultView.Sort = "TABLE_NAME";
                                // Each schema row becomes an AccessTable with only its Name set.
                                return tbls.AsEnumerable().Select(rec => new AccessTable { Name = rec.GetString("TABLE_NAME") });
                        }
                        finally
                        {
                                this.CloseConnection(ref con);
                        }
                }

                public string GetSchemaName(string tableName)
                {
                        throw new NotImplementedException();
                }

                public IEnumerable<IColumn> GetColumns(string tableName, string schema = "")
                {
                        throw new NotImplementedException();
                }

                #endregion
        }
}
