// Stand-in for Devart dotConnect for Oracle (Devart.Data.Oracle): the ADO.NET classes CynoDor.Data.Oracle (010)
// uses, built on System.Data.Common. The connection string builder works; there is no Oracle client or server,
// so OracleConnection.Open throws and nothing past it runs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;

namespace Devart.Data.Oracle
{
    public class OracleConnectionStringBuilder : DbConnectionStringBuilder
    {
        string Get(string key) => TryGetValue(key, out var v) ? Convert.ToString(v) : "";
        public string Server { get => Get("Server"); set => this["Server"] = value; }
        public string UserId { get => Get("User Id"); set => this["User Id"] = value; }
        public string Password { get => Get("Password"); set => this["Password"] = value; }
        public string Sid { get => Get("SID"); set => this["SID"] = value; }
        public bool Direct { get => Get("Direct").Equals("true", StringComparison.OrdinalIgnoreCase); set => this["Direct"] = value; }
        public int ConnectionTimeout { get => int.TryParse(Get("Connection Timeout"), out var t) ? t : 15; set => this["Connection Timeout"] = value; }
    }

    public class OracleConnection : DbConnection
    {
        ConnectionState _state = ConnectionState.Closed;
        public OracleConnection() { }
        public OracleConnection(string connectionString) { ConnectionString = connectionString; }
        public override string ConnectionString { get; set; }
        public override string Database => "";
        public override string DataSource => new OracleConnectionStringBuilder { ConnectionString = ConnectionString ?? "" }.Server;
        public override string ServerVersion => "";
        public override ConnectionState State => _state;
        public override void Open() =>
            throw new InvalidOperationException($"Oracle-Verbindung zu '{DataSource}' nicht möglich: Devart dotConnect for Oracle ist hier nur ein Platzhalter (kein Oracle-Client/-Server).");
        public override void Close() => _state = ConnectionState.Closed;
        public override void ChangeDatabase(string databaseName) => throw new NotSupportedException();
        public new OracleTransaction BeginTransaction() => (OracleTransaction)BeginDbTransaction(IsolationLevel.Unspecified);
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            if (_state != ConnectionState.Open) throw new InvalidOperationException("Die Verbindung ist nicht geöffnet.");
            return new OracleTransaction(this);
        }
        public new OracleCommand CreateCommand() => new OracleCommand("", this);
        protected override DbCommand CreateDbCommand() => CreateCommand();
        public static void ClearAllPools() { } // the stand-in keeps no pool
    }

    public class OracleTransaction : DbTransaction
    {
        readonly OracleConnection _connection;
        internal OracleTransaction(OracleConnection connection) { _connection = connection; }
        public new OracleConnection Connection => _connection;
        protected override DbConnection DbConnection => _connection;
        public override IsolationLevel IsolationLevel => IsolationLevel.ReadCommitted;
        public override void Commit() { }
        public override void Rollback() { }
    }

    public class OracleCommand : DbCommand
    {
        readonly OracleParameterCollection _parameters = new OracleParameterCollection();
        public OracleCommand() { }
        public OracleCommand(string commandText, OracleConnection connection) { CommandText = commandText; Connection = connection; }
        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; } = 30;
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }
        public new OracleConnection Connection { get; set; }
        protected override DbConnection DbConnection { get => Connection; set => Connection = (OracleConnection)value; }
        public new OracleTransaction Transaction { get; set; }
        protected override DbTransaction DbTransaction { get => Transaction; set => Transaction = (OracleTransaction)value; }
        public new OracleParameterCollection Parameters => _parameters;
        protected override DbParameterCollection DbParameterCollection => _parameters;
        public override void Cancel() { }
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() => new OracleParameter();
        // The stand-in never opens a connection (see OracleConnection.Open), so no command can run.
        Exception NotOpen() => new InvalidOperationException("Die Oracle-Verbindung ist nicht geöffnet.");
        public override int ExecuteNonQuery() => throw NotOpen();
        public override object ExecuteScalar() => throw NotOpen();
        public new OracleDataReader ExecuteReader() => ExecuteReader(CommandBehavior.Default);
        public new OracleDataReader ExecuteReader(CommandBehavior behavior) => throw NotOpen();
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw NotOpen();
    }

    /// <summary>Only the type: no reader is ever made, as no command runs.</summary>
    public abstract class OracleDataReader : DbDataReader
    {
    }

    public class OracleParameter : DbParameter
    {
        public OracleParameter() { }
        public OracleParameter(string parameterName, object value) { ParameterName = parameterName; Value = value; }
        public override DbType DbType { get; set; } = DbType.Object;
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; }
        public override string SourceColumn { get; set; }
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
        public override object Value { get; set; }
        public override int Size { get; set; }
        public override void ResetDbType() => DbType = DbType.Object;
    }

    public class OracleParameterCollection : DbParameterCollection
    {
        readonly List<DbParameter> _items = new List<DbParameter>();
        public override int Count => _items.Count;
        public override object SyncRoot => ((ICollection)_items).SyncRoot;
        public override int Add(object value) { _items.Add((DbParameter)value); return _items.Count - 1; }
        public override void AddRange(Array values) { foreach (var v in values) Add(v); }
        public override void Clear() => _items.Clear();
        public override bool Contains(object value) => _items.Contains((DbParameter)value);
        public override bool Contains(string value) => IndexOf(value) >= 0;
        public override void CopyTo(Array array, int index) => ((ICollection)_items).CopyTo(array, index);
        public override IEnumerator GetEnumerator() => _items.GetEnumerator();
        public override int IndexOf(object value) => _items.IndexOf((DbParameter)value);
        public override int IndexOf(string parameterName) => _items.FindIndex(p => p.ParameterName == parameterName);
        public override void Insert(int index, object value) => _items.Insert(index, (DbParameter)value);
        public override void Remove(object value) => _items.Remove((DbParameter)value);
        public override void RemoveAt(int index) => _items.RemoveAt(index);
        public override void RemoveAt(string parameterName) => _items.RemoveAt(IndexOf(parameterName));
        protected override DbParameter GetParameter(int index) => _items[index];
        protected override DbParameter GetParameter(string parameterName) => _items[IndexOf(parameterName)];
        protected override void SetParameter(int index, DbParameter value) => _items[index] = value;
        protected override void SetParameter(string parameterName, DbParameter value) => _items[IndexOf(parameterName)] = value;
    }

    public class OracleDataAdapter : DbDataAdapter
    {
        public OracleDataAdapter(OracleCommand selectCommand) { SelectCommand = selectCommand; }
        public OracleDataAdapter(string selectCommandText, OracleConnection connection) : this(new OracleCommand(selectCommandText, connection)) { }
        public new OracleCommand SelectCommand { get => (OracleCommand)base.SelectCommand; set => base.SelectCommand = value; }
    }

    public class OracleCommandBuilder : DbCommandBuilder
    {
        public OracleCommandBuilder(OracleDataAdapter adapter) { DataAdapter = adapter; }
        protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }
        protected override string GetParameterName(int parameterOrdinal) => ":p" + parameterOrdinal;
        protected override string GetParameterName(string parameterName) => ":" + parameterName;
        protected override string GetParameterPlaceholder(int parameterOrdinal) => ":p" + parameterOrdinal;
        protected override void SetRowUpdatingHandler(DbDataAdapter adapter) { }
    }
}
