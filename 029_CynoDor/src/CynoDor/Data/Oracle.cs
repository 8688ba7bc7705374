using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using Devart.Data.Oracle;
using System.Data.Common;
using System.Collections;
using Data;

namespace CynoDor.Data
{
  [System.Runtime.InteropServices.ComVisible(false)]
  public class Oracle : IDatabase
  {
    public const string Labelling = "Oracle";

    readonly OracleSettings _dbSettings;
    private OracleTransaction _transaction;
    private int? _Timeout = null;

    #region subklassen

    /// <summary>
    /// Oracle-Verbindungseinstellungen
    /// </summary>
    public class OracleSettings : IDbSettings
    {
      private readonly string _server;
      private readonly string _dataSource;
      private readonly string _userName;
      private readonly string _password;
      private readonly bool _integratedSecurity;

      /// <summary>
      /// Zusätzlicher Verbindungsparameter
      /// </summary>
      private readonly List<IDbSettings.DbParameter> _additionalParameters;

      /// <summary>
      /// Privater Konstruktor
      /// </summary>
      private OracleSettings()
      {
        // Defaults for every settings object: unicode on, direct off, empty SID. Other
        // constructors overwrite these entries through the properties.
        _additionalParameters = new List<IDbSettings.DbParameter>
        {
          new IDbSettings.DbParameter("unicode", true.ToString()), // Unicode
          new IDbSettings.DbParameter("direct", false.ToString()), // Verbindung direkt zur Datenbank (Oracle native) (true) oder über Devart Middleware (false)
          new IDbSettings.DbParameter("sid", ""), // Service idendifier
        };
      }

      /// <summary>
      /// Einstellungen für eine Oracle-Datenbank
      /// </summary>
      /// <param name="dataSource">Datenquelle</param>
      public OracleSettings(string dataSource) : this()
      {
        _dataSource = dataSource;
        _server = dataSource;
        _integratedSecurity = true;
      }

      /// <summary>
      /// Einstellungen für eine Oracle-Datenbank
      /// </summary>
      /// <param name="server">Server bzw. IP-Adresse des Servers</param>
      /// <param name="user">Benutzerkonto</param>
      /// <param name="password">Passwort</param>
      public OracleSettings(string server, string user, string password) : this()
      {
        _server = server;
        // An empty user or "/" switches to OS authentication. GetConnString then sends "/" as the
        // user and no password.
        _integratedSecurity = string.IsNullOrEmpty(user) || user == "/";
        _userName = user;
        _password = password;

        // ist ein / vorhanden, dann wird die SID aus dem Servernamen gelesen
        if (server.Contains("/"))
        {
          string[] parts = server.Split('/');
          Sid = parts[1].Split('.')[0];
        }
        else
          Sid = "";
      }

      /// <summary>
      /// Einstellungen für eine Oracle-Datenbank
      /// </summary>
      /// <param name="dataSource">Datenquelle (Server bzw. IP-Adresse des Servers)</param>
      /// <param name="user">Benutzerkonto</param>
      /// <param name="password">Passwort</param>
      /// <param name="direct">Verbindung direkt zur Datenbank (Oracle native) (true) oder über Devart Middleware (false)</param>
      public OracleSettings(string dataSource, string user, string password, bool direct) : this(dataSource, user, password)
      {
        Direct = direct;
      }

      /// <summary>
      /// Einstellungen für eine Oracle-Datenbank
      /// </summary>
      /// <param name="dataSource">Datenquelle (Server bzw. IP-Adresse des Servers)</param>
      /// <param name="user">Benutzerkonto</param>
      /// <param name="password">Passwort</param>
      /// <param name="direct">Verbindung direkt zur Datenbank (Oracle native) (true) oder über Devart Middleware (false)</param>
      /// <param name="schema">Schema, das standardmäßig verwendet wird</param>
      public OracleSettings(string dataSource, string user, string password, bool direct, string schema)
        : this(dataSource, user, password, direct)
      {
        Schema = schema;
      }

      /// <summary>
      /// Server bzw. IP-Adresse des Servers
      /// </summary>
      public string Server
      {
        get { return _server; }
      }

      /// <summary>
      /// Datenbankname
      /// </summary>
      public string Database
      {
        // A null data source reads as an empty string. Only the one-argument constructor sets it.
        get { return _dataSource ?? ""; }
      }

      /// <summary>
      /// Anmeldename
      /// </summary>
      public string UserName
      {
        get { return _userName; }
      }

      /// <summary>
      /// Passwort
      /// </summary>
      public string Password
      {
        get { return _password; }
      }

      /// <summary>
      /// Service identifier (direct connection only)
      /// </summary>
      public string Sid
      {
        get { return this.GetParameter("sid"); }
        private set { this.SetParameter("sid", value); }
      }

      /// <summary>
      /// Schema, das standardmäßig verwendet wird
      /// </summary>
      public string Schema
      { 
        get { return this.GetParameter("schema"); }
        private set { this.SetParameter("schema", value); }
      }

      /// <summary>
      /// Unicode-Nutzung
      /// </summary>
      public bool Unicode
      {
        // When the parameter is missing or cannot be converted, the getter falls back to true.
        get { return this.GetParameter("unicode").ConvertTo(true); }
        set { this.SetParameter("unicode", value.ToString()); }
      }

      /// <summary>
      /// Verbindung direkt zur Datenbank (Oracle native) (true) oder über Devart Middleware (false)
      /// </summary>
      public bool Direct
      {
        // Falls back to true when the parameter is missing, but the private constructor always
        // stores false first.
        get { return this.GetParameter("direct").ConvertTo(true); }
        private set { this.SetParameter("direct", value.ToString()); }
      }

      /// <summary>
      /// Zeitspanne in Sekunden während des Verbindungsaufbaus auf eine Antwort gewartet wird bevor der Versuch abgebrochen wird.
      /// </summary>
      public int ConnectionTimeout
      {
        // The default is 15 seconds when no value has been set.
        get { return this.GetParameter("connectiontimeout").ConvertTo(15); }
        set { this.SetParameter("connectiontimeout", value.ToString()); }
      }

      /// <summary>
      /// Erstellt ein neues Connection-Object auf Basis des ConnectionStrings anhand der NoMiddleware-Devart-Komponente 
      /// </summary>
      /// <returns>neues Oracle NoMiddleware-Connection-Object</returns>
      public OracleConnection OracleConnectionDirect
      {
        // Each access builds a new, unopened connection.
        get { return new OracleConnection(GetConnString()); }
      }

      /// <summary>
      /// Gibt den Verbindungsstring zurück
      /// </summary>
      /// <returns>Verbindungsstring</returns>
      private string GetConnString()
      {
        OracleConnectionStringBuilder orclCsb = new OracleConnectionStringBuilder();

        // Benutzername / Passwort
        if (IntegratedSecurity)
        {
          orclCsb.UserId = "/";
        }
        else
        {
          orclCsb.UserId = UserName;
          orclCsb.Password = Password;
        }

        // Server / SID
        if (Direct)
        {
          orclCsb.Direct = true;
          // A direct connection needs the host without the "/SID..." part. The SID goes into its
          // own setting.
          orclCsb.Server = Server.Split('/')[0];
          orclCsb.Sid = Sid;
        }
        else
        {
          // Without direct mode the full server string, including any "/service", is handed to the
          // provider.
          orclCsb.Server = Server;
        }

        // Verbindungstimeout
        orclCsb.ConnectionTimeout = ConnectionTimeout;

        // Rückgabe
        return orclCsb.ConnectionString;
      }

      /// <summary>
      /// Windows-Authentifizierung
      /// </summary>
      public bool IntegratedSecurity
      {
        get { return _integratedSecurity; }
      }

      /// <summary>
      /// Zusätzliche Verbindungsparameter
      /// </summary>
      public List<IDbSettings.DbParameter> AdditionalParameters
      {
        get { return _additionalParameters; }
      }
    }


    #region Tabelleninformationen bzw. Metadaten

    public class Table : ITable
    {
      #region Eigenschaften

      private string _Name;

      private string _Schema;

      private string _TableTypeName;

      #endregion

      #region Konstruktoren

      public Table()
      {
      }

      #endregion

      #region ITable-Implementierung

      public string Name
      {
        get { return _Name; }
        set { _Name = value; }
      }

      public string Schema
      {
        get { return _Schema; }
        set { _Schema = value; }
      }

      public string TableTypeName
      {
        get { return _TableTypeName; }
        set { _TableTypeName = value; }
      }

      public DbTableType TableType
      {
        get
        {
          // Only the literal type names produced by GetTables are recognized. Any other value
          // reports Unknown.
          switch (TableTypeName)
          {
            case "BASE TABLE":
              {
                return DbTableType.Table;
              }
            case "VIEW":
              {
                return DbTableType.View;
              }
            default:
              {
                return DbTableType.Unknown;
              }
          }
        }
      }

      public string TableTypeDescription
      {
        get
        {
          DbTableType ttype = TableType;

          switch (ttype)
          {
            case DbTableType.Table:
              return "Oracle Tabelle";
            case DbTableType.View:
              return "Oracle Sicht";
            default:
              return "Oracle Unbekannt";
          }

        }
      }

      #endregion

      public override string ToString()
      {
        return Name;
      }
    }

    /// <summary>
    /// Oracle-Tabellentyp, zu finden in view all_objects
    /// </summary>
    public enum OracleTableType
    {
      /// <summary>
      /// Undefined
      /// </summary>
      [System.ComponentModel.Description("Oracle Unbekannt")]
      OracleUnknown = 0,
      /// <summary>
      /// A table is a tabular 2D database object
      /// </summary>
      [System.ComponentModel.Description("Oracle Tabelle")]
      OracleTable = 1,
      /// <summary>
      /// A view is a pre-stored SQL query
      /// </summary>
      [System.ComponentModel.Description("Oracle Sicht")]
      OracleView = 2
    }

    public class Column : IColumn
    {
      #region Eigenschaften

      private string _Name;
      private string _DisplayName;
      private string _dataType;
      private Type _Type;
      private int _DataTypeLength;
      private int _DataTypeDecimalplaces;
      private int _DefaultOrder;
      private bool _IsPrimaryKey;

      private string _Format;
      private bool _Searchable;


      #endregion

      #region Eigenschaftenmethoden

      public string Name
      {
        get { return _Name; }
        set { _Name = value; }
      }

      public string DisplayName
      {
        get { return _DisplayName; }
        set { _DisplayName = value; }
      }

      public string DataType
      {
        get { return _dataType; }
        set
        {
          _dataType = value;
          // Type, Format and Searchable are derived at this moment from the current length and
          // scale. Setting DataTypeLength or DataTypeDecimalplaces afterwards does not update
          // them.
          GetFormat();
        }
      }

      public Type Type
      {
        get { return _Type; }
        set { _Type = value; }
      }

      public int DataTypeLength
      {
        get { return _DataTypeLength; }
        set { _DataTypeLength = value; }
      }

      public int DataTypeDecimalplaces
      {
        get { return _DataTypeDecimalplaces; }
        set { _DataTypeDecimalplaces = value; }
      }

      public int DefaultOrder
      {
        get { return _DefaultOrder; }
        set { _DefaultOrder = value; }
      }

      public bool IsPrimaryKey
      {
        get { return _IsPrimaryKey; }
        set { _IsPrimaryKey = value; }
      }

      public string Format
      {
        get { return _Format; }
        set { _Format = value; }
      }

      public bool Searchable
      {
        get { return _Searchable; }
        set { _Searchable = value; }
      }

      #endregion

      #region Konstruktoren
      public Column()
        : this("")
      {
      }

      public Column(string pName)
        : this(pName, pName)
      {
      }

      public Column(string pName, string pDisplayName)
      {
        Name = pName;
        DisplayName = pDisplayName;
        DefaultOrder = -1;
      }
      #endregion

      public override string ToString()
      {
        return DisplayName;
      }

      #region Equality Operations

      /// <summary>
      /// Columns are equal when their Names match with ordinal, case-sensitive comparison.
      /// DisplayName and type are ignored.
      /// </summary>
      public bool Equals(IColumn col)
      {
        if (ReferenceEquals(null, col))
          return false;
        if (ReferenceEquals(this, col))
          return true;

        return col.Name == Name;
      }

      public bool Equals(string col)
      {
        return col == Name;
      }

      public override bool Equals(object obj)
      {
        // A string compares against Name, so column.Equals("ID") is true for a column named ID.
        // Any other non-Column object gives false.
        if (obj is string)
          return Equals(Convert.ToString(obj));
        return Equals(obj as Column);
      }

      public override int GetHashCode()
      {
        return Name == null ? 0 : Name.GetHashCode();
      }


      #endregion

      private void GetFormat()
      {
        switch (DataType.ToLower())
        {
          case "date":
            Type = typeof(DateTime);
            Format = "{0:d}";
            Searchable = true;
            break;
          case "datetime":
          case "datetime2":
            Type = typeof(DateTime);
            Format = "{0:f}";
            Searchable = true;
            break;
          case "number":
            // A NUMBER with a non-zero scale always maps to decimal, whatever its precision. For
            // example, NUMBER(10,2) becomes decimal, not int.
            if (DataTypeDecimalplaces.IsNotEmpty())
            {
              Type = typeof(decimal);
              Searchable = true;
              return;
            }
            // Integral types are chosen only for these exact precisions: 1 bool, 3 byte, 6 short,
            // 10 int, 19 long. Any other precision, such as NUMBER(8), leaves Type and Searchable
            // at their earlier values, which are null and false on a new column.
            switch (DataTypeLength)
            {
              case 1:
                Type = typeof(bool);
                Searchable = true;
                break;
              case 3:
                Type = typeof(byte);
                Searchable = true;
                break;
              case 6:
                Type = typeof(short);
                Searchable = true;
                break;
              case 10:
                Type = typeof(int);
                Searchable = true;
                break;
              case 19:
                Type = typeof(long);
                Searchable = true;
                break;
            }
            break;
          case "decimal":
          case "numeric":
            Type = typeof(decimal);
            Searchable = true;
            break;
          case "float":
            Type = typeof(double);
            Searchable = true;
            break;
          case "int":
          case "smallint":
          case "integer":
          case "bigint":
            Type = typeof(int);
            Searchable = true;
            break;
          case "varchar2":
          case "char":
          case "varchar":
          case "nchar":
          case "nvarchar":
          case "nvarchar2":
            Type = typeof(string);
            Searchable = true;
            break;
          case "sdo_geometry":
          case "geometry":
          case "geography":
          case "st_annotation_text":
            Type = typeof(string);
            Searchable = false;
            break;
          default:
            Type = typeof(string);
            Searchable = false;
            break;
        }
      }
    }

    #endregion

    #region Konstruktoren

    public Oracle(OracleSettings oracleSettings)
    {
      _dbSettings = oracleSettings;
    }

    public Oracle(OracleSettings orclSettings, int timeout)
    {
      _dbSettings = orclSettings;
      // This timeout applies to ExecuteScalar calls without their own timeout value.
      this.Timeout = timeout;
    }

    public Oracle(OracleSettings oracleSettings, bool hasTransaction)
    {
      _dbSettings = oracleSettings;
      // Opens a connection at once and keeps it open until commit or rollback.
      if (hasTransaction)
        BeginTransaction();
    }

    #endregion

    #region Eigenschaften

    /// <summary>
    /// Datenbankeinstellungen
    /// </summary>
    public IDbSettings DbSet
    {
      get { return _dbSettings; }
    }

    /// <summary>
    /// Gibt an, ob eine Transaktion geöffnet ist
    /// </summary>
    public bool HasTransaction
    {
      get { return _transaction.IsNotNull(); }
    }

    /// <summary>
    /// Query ExecuteTiemout
    /// </summary>
    public int? Timeout { get { return _Timeout; } set { _Timeout = value; } }

    private OracleSettings _oracleDbSettings = null;

    private OracleSettings OracleDbSet
    {
      get
      {
        // Casts lazily and caches. The cast always succeeds because every constructor takes an
        // OracleSettings.
        if (_oracleDbSettings == null)
          _oracleDbSettings = (OracleSettings)_dbSettings;
        return _oracleDbSettings;
      }
    }

    #endregion

    /// <summary>
    /// Öffnet eine Verbindung zu einer Oracle-Datenbank
    /// </summary>
    /// <returns>Ein offenes Oracle-Verbindungsobjekt.</returns>
    private OracleConnection OpenConnection()
    {
      // Outside a transaction every call gets its own new, opened connection. Inside one, all
      // calls share the transaction's connection, so their statements see each other's uncommitted
      // changes.
      if (_transaction.IsNull())
      {
        OracleConnection con = OracleDbSet.OracleConnectionDirect;
        con.Open();
        return con;
      }
      return _transaction.Connection;
    }

    /// <summary>
    /// Schließt eine geöffnete Verbindung zu einem Datenbankserver
    /// </summary>
    /// <param name="con">Zu schließende Verbindung.</param>
    private bool CloseConnection(ref OracleConnection con)
    {
      return CloseConnection(ref con, false);
    }

    private bool CloseConnection(ref OracleConnection con, bool closePool)
    {
      // diese Verbindung ist die einzige, die beim DB-Objekt geöffnet ist, also für den Zweig: keine Transaktion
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
          
          // Clears the caller's reference through ref, so a second close call finds null and does
          // nothing.
          con = null;
        }

        return true;
      }
      return false;
    }

    /// <summary>
    /// Lädt eine Tabelle aus einer Oracle-Datenbank und gibt das geladene Datenset zurück
    /// </summary>
    /// <param name="tableName">Der Name der zu ladenden Tabelle</param>
    /// <returns>Einen Datenset</returns>
    public DataTable GetDataTable(string tableName)
    {
      return GetDataTable(tableName, "");
    }

    /// <summary>
    /// Lädt eine Tabelle aus einer Oracle-Datenbank und gibt das geladene Datenset zurück
    /// </summary>
    /// <param name="tableName">Der Name der zu ladenden Tabelle</param>
    /// <param name="query">Das anzuwendende SQL-Statement</param>
    /// <returns>Einen Datenset</returns>
    public DataTable GetDataTable(string tableName, string query)
    {
      return GetDataTable(tableName, GetSchema(""), query);
    }

    /// <summary>
    /// Lädt eine Tabelle aus einer Oracle-Datenbank und gibt das geladene Datenset zurück
    /// </summary>
    /// <param name="tableName">Der Name der zu ladenden Tabelle</param>
    /// <param name="schema">Das gewünschte Schema</param>
    /// <param name="query">Das anzuwendende SQL-Statement</param>
    /// <returns>Einen Datenset</returns>
    public DataTable GetDataTable(string tableName, string schema, string query)
    {
      // An empty query selects the whole table as SCHEMA.TABLE, both upper-cased. Unquoted Oracle
      // identifiers are stored in upper case, so "mytab" in schema "scott" becomes SCOTT.MYTAB.
      string sQuery = !query.IsEmpty() ? query : string.Format("select * from {0}.{1}", schema.ToUpper(), tableName.ToUpper());

      return GetDataTable(tableName, sQuery, CommandType.Text, null);
    }

    public DataTable GetDataTable(string tblName, string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
    {
      OracleDataAdapter odap = null;
      OracleCommand cmd = null;
      OracleConnection con = null;

      try
      {
        con = OpenConnection();
        cmd = con.CreateCommand();
        cmd.CommandType = cmdTyp;
        cmd.Transaction = _transaction;
        cmd.CommandText = cmdText;

        if (@params != null)
          cmd.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

        odap = new OracleDataAdapter(cmd);
        // AddWithKey loads primary-key information into the DataTable, so rows can later be
        // written back by key.
        odap.MissingSchemaAction = MissingSchemaAction.AddWithKey;
        odap.SelectCommand.Transaction = _transaction;
        DataTable dtb = new DataTable();
        // Loading data suspends notifications and constraint checks during Fill. They are checked
        // again at EndLoadData.
        dtb.BeginInit();
        dtb.BeginLoadData();
        odap.Fill(dtb);
        // The table name is set after Fill, so UpdateDataTable later addresses the table by this
        // name.
        dtb.TableName = tblName;
        dtb.EndLoadData();
        dtb.EndInit();
        return dtb;
      }
      catch (Exception ex)
      {
        // Rethrows with the command text appended to the message, so failing SQL can be read from
        // the exception. The original is kept as InnerException.
        throw new Exception(ex.Message + Environment.NewLine + cmdText, ex);
      }
      finally
      {
        if (odap.IsNotNull())
          odap.Dispose();
        CloseConnection(ref con);
      }
    }

    public object ExecuteScalar(String query)
    {
      return ExecuteScalar(query, CommandType.Text, null, null);
    }

    public object ExecuteScalar(String cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
    {
      return ExecuteScalar(cmdText, cmdTyp, null, @params);
    }

    public object ExecuteScalar(String cmdText, System.Data.CommandType cmdTyp, int? timeoutVal, List<IDatabase.DataParameter> @params)
    {
      OracleCommand cmd = null;
      OracleConnection con = null;
      object res = null;

      try
      {
        con = OpenConnection();
        cmd = con.CreateCommand();

        // An explicit timeout wins over the object's Timeout. If both are null, the provider's
        // default command timeout stays in place.
        if (timeoutVal != null)
          cmd.CommandTimeout = timeoutVal.Value;
        else if (this.Timeout != null)
          cmd.CommandTimeout = this.Timeout.Value;

        cmd.CommandType = cmdTyp;
        cmd.Transaction = _transaction;
        cmd.CommandText = cmdText;  // Query Text

        // Null or empty parameter lists add nothing.
        if (@params.IsNotEmpty())
          cmd.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

        res = cmd.ExecuteScalar();
      }
      finally
      {
        if (cmd.IsNotNull())
          cmd.Dispose(); ;
        CloseConnection(ref con);
      }

      return res;
    }

    public int ExecuteNonQuery(string query)
    {
      return ExecuteNonQuery(query, CommandType.Text, null);
    }

    public int ExecuteNonQuery(string query, bool ignoreError)
    {
      try
      {
        return ExecuteNonQuery(query, CommandType.Text, null);
      }
      catch (Exception)
      {
        // When ignoreError is true, any failure returns 0, the same value a statement affecting no
        // rows returns. Callers cannot tell the two apart.
        if (ignoreError)
        {
          return 0;
        }
        else
        {
          throw;
        }
      }
    }

    public int ExecuteNonQuery(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
    {
      OracleCommand cmd = null;
      OracleConnection con = null;
      int res = 0;

      try
      {
        con = OpenConnection();
        cmd = con.CreateCommand();
        cmd.CommandType = cmdTyp;
        cmd.Transaction = _transaction;
        cmd.CommandText = cmdText;

        if (@params.IsNotEmpty())
          cmd.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

        res = cmd.ExecuteNonQuery();
      }
      catch (Exception ex)
      {
        throw new Exception(ex.Message + Environment.NewLine + cmdText, ex);
      }
      finally
      {
        if (cmd.IsNotNull())
          cmd.Dispose(); ;
        CloseConnection(ref con);
      }

      return res;
    }

    /// <summary>
    /// Führt Sql-Statements in einer Oracle-Datenbank im Batch aus. Im Gegensatz zu ExecuteNonQuery können auch mehrere Statements getrennt durch Semikola angegeben werden.
    /// </summary>
    /// <param name="query">Zeichenfolge mit dem SQL-Text der Abfrage</param>
    /// <returns>Anzahl der betroffenen Datensätze</returns>
    public int ExecuteNonQueryBatch(string query)
    {
      return ExecuteNonQueryBatch(query, CommandType.Text, null);
    }

    public int ExecuteNonQueryBatch(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
    {
      OracleCommand cmd = null;
      OracleConnection con = null;

      try
      {
        con = OpenConnection();
        cmd = con.CreateCommand();
        cmd.CommandType = cmdTyp;
        cmd.Transaction = _transaction;

        if (@params.IsNotEmpty())
          cmd.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

        // Every ';' splits the text, including one inside a string literal or a PL/SQL block. All
        // pieces run on the same command, with the same parameters attached to each.
        string[] buffers = cmdText.Split(new[] { ';' });

        for (int i = 0; i < buffers.Length; i++)
        {
          string sqlQuery = buffers[i];

          // Empty pieces are skipped, so a trailing ';' or ';;' does not run an empty statement.
          if (sqlQuery.IsNotEmpty()) // nichts machen, wenn nichts zu tun ist
          {
            cmd.CommandText = sqlQuery;
            cmd.ExecuteNonQuery();
          }
        };

        // Always returns 1 when all pieces succeed. Row counts of the single statements are
        // discarded.
        return 1;
      }
      catch (Exception ex)
      {
        throw new Exception(ex.Message + Environment.NewLine + cmdText, ex);
      }
      finally
      {
        if (cmd.IsNotNull())
          cmd.Dispose(); ;
        CloseConnection(ref con);
      }
    }

    /// <summary>
    /// Prüft ob Tabelle existiert.
    /// </summary>
    /// <param name="tableName">Name der Tabelle</param>
    /// <param name="schema">Schema der Tabelle</param>
    public bool TableExists(string tableName, string schema = "")
    {
      // Checks base tables first and views second. Either one makes the name count as existing.
      return (TableExistsBase(tableName, schema) || TableExistsView(tableName, schema));
    }

    public bool TableExistsBase(string tableName, string schema = "")
    {
      string sqlText = string.Format("SELECT COUNT(*) FROM ALL_TABLES WHERE TABLE_NAME = {0} AND OWNER = {1}", HQ(tableName.ToUpper()), HQ(GetSchema(schema).ToUpper()));
      // A null or non-numeric scalar converts to -1, so a failed count reads as "does not exist".
      return ExecuteScalar(sqlText).ConvertToInt(-1) > 0;
    }

    public bool TableExistsView(string tableName, string schema = "")
    {
      string sqlText = string.Format("SELECT COUNT(*) FROM ALL_VIEWS WHERE VIEW_NAME = {0} AND OWNER = {1}", HQ(tableName.ToUpper()), HQ(GetSchema(schema).ToUpper()));
      return ExecuteScalar(sqlText).ConvertToInt(-1) > 0;
    }

    /// <summary>
    /// Ermittelt die Tabellen, die im Schema vorhanden sind.
    /// </summary>
    /// <param name="schema">Schema, in dem nach Tabellen gesucht wird.</param>
    /// <returns>Eine IEnumerable mit allen vorhandenen Tabellen.</returns>
    public IEnumerable<ITable> GetTables(string schema = "")
    {
      // The literal type names 'BASE TABLE' and 'VIEW' are the exact strings Table.TableType
      // matches on. Changing them here makes every entry report Unknown.
      string sqlText = string.Format("(SELECT TABLE_NAME AS TABLE_NAME, OWNER AS TABLE_SCHEMA, 'BASE TABLE' AS TABLE_TYPE FROM ALL_TABLES WHERE OWNER = {0}) UNION (SELECT VIEW_NAME AS TABLE_NAME, OWNER AS TABLE_SCHEMA, 'VIEW' AS TABLE_TYPE FROM ALL_VIEWS WHERE OWNER = {0}) ORDER BY TABLE_NAME", HQ(GetSchema(schema).ToUpper()));

      IDataReader iRdr = null;
      OracleConnection con = null; ;

      // This is an iterator. The connection opens on the first MoveNext, not on the call, and
      // closes when enumeration ends or the enumerator is disposed. An enumeration abandoned
      // without disposal keeps the connection open.
      try
      {
        con = OpenConnection();

        OracleCommand cmd = con.CreateCommand();
        cmd.CommandType = CommandType.Text;
        cmd.Transaction = _transaction;
        cmd.CommandText = sqlText;
        iRdr = cmd.ExecuteReader();

        while (iRdr.Read())
        {
          yield return new Table
            {
              Name = iRdr.GetString("TABLE_NAME", ""),
              Schema = iRdr.GetString("TABLE_SCHEMA", ""),
              TableTypeName = iRdr.GetString("TABLE_TYPE", "")
            };
        }
      }
      finally
      {
        if (iRdr != null)
        {
          if (iRdr.IsClosed == false) iRdr.Close();
          iRdr.Dispose();
        }
        CloseConnection(ref con);
      }
    }

    /// <summary>
    /// Ermittelt die Spalten, die in einer Tabelle vorhanden sind.
    /// </summary>
    /// <param name="tableName">Tabelle, für die Spalten gesucht werden.</param>
    /// <param name="schema">Schema der Tabelle.</param>
    /// <returns>Eine IEnumerable mit allen vorhandenen Spalten/</returns>
    public IEnumerable<IColumn> GetColumns(string tableName, string schema = "")
    {
      // Position of the column in reader order, starting at 0. It is given to each yielded column
      // as DefaultOrder.
      int defaultOrder = 0;

      // This is an iterator. Nothing is queried until enumeration starts, and the connection lives
      // until enumeration ends or is disposed.
      OracleConnection con = OpenConnection();
      using (_transaction.IsNull() ? con : null)
      {
        using (OracleCommand cmd = con.CreateCommand())
        {
          // alle primary keys des Schemas und der Tabelle suchen und als Liste abspeichern
          cmd.CommandText = string.Format("SELECT COLUMN_NAME, DATA_TYPE, DATA_LENGTH, DATA_PRECISION, DATA_SCALE FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = {0} AND OWNER = {1}", HQ(tableName.ToUpper()), HQ(GetSchema(schema).ToUpper()));
          // Only the first primary-key column is used, so in a composite key only one column is
          // flagged. The lookup passes an empty schema, so it always uses the default schema from
          // GetSchema, whatever schema was given here.
          string primaryKey = GetPrimaryKeyColumnNames(tableName, "").FirstOrDefault();

          using (OracleDataReader rd = cmd.ExecuteReader(CommandBehavior.Default))
          {
            while (rd.Read())
            {
              int colLength, decimalPlace;

              // Werte des Feldes auslesen
              string colName = rd.GetString("COLUMN_NAME");
              string dataType = rd.GetString("DATA_TYPE");

              bool isPrimaryKey = (colName == primaryKey);

              colLength = 0; decimalPlace = 0;
              // Length and scale come from different dictionary columns depending on the type.
              // Character and geometry types use DATA_LENGTH. Numeric types use DATA_PRECISION and
              // DATA_SCALE. Any other type keeps 0 for both.
              switch (dataType.ToLower())
              {
                case "nvarchar":
                case "nvarchar2":
                case "char":
                case "varchar":
                case "varchar2":
                case "nchar":
                case "sdo_geometry":
                case "st_annotation_text":
                  colLength = rd.GetInt32("DATA_LENGTH");
                  break;
                case "int":
                case "decimal":
                case "number":
                case "float":
                  colLength = rd.GetInt32("DATA_PRECISION");
                  decimalPlace = rd.GetInt32("DATA_SCALE");
                  break;
                case "date":
                case "datetime":
                case "datetime2":
                  colLength = rd.GetInt32("DATA_LENGTH");
                  break;
              }

              // Tabellenobjekt befüllen
              yield return new Column
              {
                IsPrimaryKey = isPrimaryKey,
                Name = colName,
                DisplayName = colName,
                DataTypeLength = colLength,
                DataTypeDecimalplaces = decimalPlace,
                DataType = dataType,
                DefaultOrder = defaultOrder
              };

              defaultOrder++;
            }
          }
        }
      }
    }

    public IColumn GetColumn(string tableName, string columnName, string schema = "")
    {
      OracleConnection con = OpenConnection();
      using (_transaction.IsNull() ? con : null)
      {
        using (OracleCommand cmd = con.CreateCommand())
        {
          // alle primary keys des Schemas und der Tabelle suchen und als Liste abspeichern
          cmd.CommandText = string.Format("SELECT COLUMN_NAME, DATA_TYPE, DATA_LENGTH, DATA_PRECISION, DATA_SCALE FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = {0} AND OWNER = {1} AND COLUMN_NAME = {2}", HQ(tableName.ToUpper()), HQ(GetSchema(schema).ToUpper()), HQ(columnName.ToUpper()));

          string primaryKey = GetPrimaryKeyColumnNames(tableName, "").FirstOrDefault();

          using (OracleDataReader rd = cmd.ExecuteReader(CommandBehavior.Default))
          {
            // Returns on the first matching row. If no column of that name exists, the loop never
            // runs and the method returns null.
            while (rd.Read())
            {
              int colLength, decimalPlace;

              // Werte des Feldes auslesen
              string colName = rd.GetString("COLUMN_NAME");
              string dataType = rd.GetString("DATA_TYPE");

              // Only the first primary-key column of the default schema is compared, as in
              // GetColumns.
              bool isPrimaryKey = (colName == primaryKey);

              colLength = 0;
              decimalPlace = 0;

              switch (dataType.ToLower())
              {
                case "nvarchar":
                case "nvarchar2":
                case "char":
                case "varchar":
                case "varchar2":
                case "nchar":
                case "sdo_geometry":
                case "st_annotation_text":
                  colLength = rd.GetInt32("DATA_LENGTH");
                  break;
                case "int":
                case "decimal":
                case "number":
                case "float":
                  colLength = rd.GetInt32("DATA_PRECISION");
                  decimalPlace = rd.GetInt32("DATA_SCALE");
                  break;
                case "date":
                case "datetime":
                case "datetime2":
                  colLength = rd.GetInt32("DATA_LENGTH");
                  break;
              }

              // Tabellenobjekt befüllen
              return new Column
              {
                IsPrimaryKey = isPrimaryKey,
                Name = colName,
                DisplayName = colName,
                DataTypeLength = colLength,
                DataTypeDecimalplaces = decimalPlace,
                DataType = dataType,
                DefaultOrder = -1
              };
            }
          }
        }
      }

      return null;
    }

    /// <summary>
    /// Ermittelt den Typen der Oracle-Datenbanktabelle.
    /// </summary>
    public OracleTableType GetTableType(string tblName, string schema = "")
    {
      // Base tables are checked before views, so a name found as both reports OracleTable.
      if (TableExistsBase(tblName, schema))
        return OracleTableType.OracleTable;
      if (TableExistsView(tblName, schema))
        return OracleTableType.OracleView;
      return OracleTableType.OracleUnknown;
    }

    public string GetTableTypeDescription(string tblName, string schema = "")
    {
      return GetTableType(tblName, schema).GetEnumDescription();
    }

    /// <summary>
    /// Liefert wichtige Datenbankschema-Infos über die Verbindung zur Oracle-Datenbank (kann innerhalb einer Transaktion nicht verwendet werden!)
    /// </summary>
    /// <returns>Ein Datatable, das die gefragten Informationen enthält.</returns>
    public DataTable GetConnectionSchemaTable(string collectionName)
    {
      OracleConnection con = null;
      try
      {
        // Refuses to run inside a transaction, so it never works on the transaction's shared
        // connection.
        if (_transaction.IsNotNull())
          throw new Exception("GetSchema funktioniert nicht innerhalb einer Transaktion!");

        con = OpenConnection();
        return con.GetSchema(collectionName);
      }
      finally
      {
        CloseConnection(ref con);
      }
    }

    /// <summary>
    /// Liefert wichtige Datenbankschema-Infos über eine Tabelle in der Oracle-Datenbank.
    /// </summary>
    /// <param name="tableName">Der Name der Tabelle</param>
    /// <param name="schema">Das Schema, in der sich die Tabelle befindet</param>
    /// <returns>Ein Datatable, das die gefragten Informationen enthält.</returns>
    public DataTable GetSchemaTable(string tableName, string schema = "")
    {
      IDbCommand cmd = null;
      IDataReader rdr = null;
      OracleConnection con = null;
      try
      {
        con = OpenConnection();
        cmd = con.CreateCommand();
        cmd.CommandText = string.Format("SELECT * FROM {0}.{1} ", GetSchema(schema).ToUpper(), tableName.ToUpper());
        cmd.Transaction = _transaction;
        // SchemaOnly returns column metadata without fetching rows, so this stays cheap on large
        // tables.
        rdr = cmd.ExecuteReader(CommandBehavior.SchemaOnly);

        DataTable dt = rdr.GetSchemaTable();
        rdr.Close();
        return dt;
      }
      finally
      {
        if (rdr.IsNotNull())
        {
          if (rdr.IsClosed == false) rdr.Close();
          rdr.Dispose();
        }

        if (cmd.IsNotNull())
          cmd.Dispose();

        CloseConnection(ref con);
      }
    }

    /// <summary>
    /// Liefert eine Liste von Ergebnissen zurück.
    /// </summary>
    /// <param name="query">SQL-Abfrage</param>
    public List<string> GetList(string query)
    {
      return GetList(query, CommandType.Text, null);
    }

    public List<string> GetList(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
    {
      IDataReader iRdr = null;
      List<string> lstVal = new List<string>();
      OracleConnection con = null;

      try
      {
        con = OpenConnection();
        OracleCommand cmd = con.CreateCommand();
        cmd.CommandType = cmdTyp;
        cmd.Transaction = _transaction;
        cmd.CommandText = cmdText;  // Query Text

        if (@params != null)
          cmd.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

        // Datenbereich erstellen
        iRdr = cmd.ExecuteReader();
        while (iRdr.Read())
        {
          // NULLs in the first column are skipped, so the list can be shorter than the row count.
          // Only the first column of each row is read.
          if (!iRdr.IsDBNull(0))
          {
            lstVal.Add(iRdr[0].ToString());
          }
        }

        return lstVal;
      }
      finally
      {
        if (iRdr.IsNotNull())
        {
          if (iRdr.IsClosed == false) iRdr.Close();
          iRdr.Dispose();  // die Datenmengen freigeben
        }
        CloseConnection(ref con);
      }
    }

    /// <summary>
    /// Liefert eine Liste von Ergebnissen zurück.
    /// </summary>
    /// <param name="query">SQL-Abfrage</param>
    /// <returns>Liste von Ergebnissen.</returns>
    public IEnumerable<object> GetEnumerable(string query)
    {
      return GetEnumerable(query, CommandType.Text, null);
    }

    /// <summary>
    /// Liefert eine Liste von Ergebnissen zurück.
    /// </summary>
    /// <returns>Liste von Ergebnissen.</returns>
    public IEnumerable<object> GetEnumerable(string cmdText, CommandType cmdTyp, IEnumerable<IDatabase.DataParameter> @params)
    {
      IDataReader iRdr = null;
      OracleConnection con = null;

      try
      {
        con = OpenConnection();
        OracleCommand cmd = con.CreateCommand();
        cmd.CommandType = cmdTyp;
        cmd.Transaction = _transaction;
        cmd.CommandText = cmdText;  // Query Text

        if (@params.IsNotNull())
          cmd.Parameters.AddRange(@params.Select(param => new OracleParameter(param.Name, param.Value)).ToArray());

        // Datenbereich erstellen
        iRdr = cmd.ExecuteReader();
        while (iRdr.Read())
        {
          // NULL values in the first column are skipped. Rows are yielded lazily while the
          // connection stays open.
          if (iRdr.IsDBNull(0))
            continue;
          yield return iRdr[0];
        }
      }
      finally
      {
        if (iRdr.IsNotNull())
        {
          if (iRdr.IsClosed == false) iRdr.Close();
          iRdr.Dispose();  // die Datenmengen freigeben
        }
        CloseConnection(ref con);
      }
    }

    /// <summary>
    /// Startet eine Transaktion
    /// </summary>
    public void BeginTransaction()
    {
      // Only one transaction per object. A second BeginTransaction throws instead of nesting.
      if (HasTransaction)
      {
        throw new NotSupportedException("Das DataBase-Objekt besitzt bereits eine Transaktion!");
      }

      // This connection is not closed here. It stays open as the transaction's connection until
      // CommitTransaction or RollbackTransaction closes it.
      OracleConnection con = OpenConnection();
      _transaction = con.BeginTransaction();
    }

    /// <summary>
    /// Schließt eine Transaktion positiv
    /// </summary>
    public void CommitTransaction()
    {
      // Does nothing when no transaction is open.
      if (!_transaction.IsNull())
      {
        // Commit first, then close the shared connection, then clear the field. After that,
        // HasTransaction is false and later calls open their own connections again.
        _transaction.Commit();

        if (_transaction.Connection.IsNotNull())
          if (_transaction.Connection.State == ConnectionState.Open)
            _transaction.Connection.Close();

        _transaction = null;
      }
    }

    /// <summary>
    /// Schließt eine Transaktion negativ
    /// </summary>
    public void RollbackTransaction()
    {
      // Does nothing when no transaction is open.
      if (!_transaction.IsNull())
      {
        _transaction.Rollback();

        if (_transaction.Connection.IsNotNull())
          if (_transaction.Connection.State == ConnectionState.Open)
            _transaction.Connection.Close();

        _transaction = null;
      }
    }

    /// <summary>
    /// Schreibt ein DataTable auf die Datenbank.
    /// </summary>
    /// <param name="dt">DataTabled, das gespeichert werden soll.</param>
    /// <returns>Ob das Speichern erfolgreich war.</returns>
    public bool UpdateDataTable(DataTable dt)
    {
      return UpdateDataTable(dt, GetSchema(""));
    }

    /// <summary>
    /// Schreibt ein DataTable auf die Datenbank.
    /// </summary>
    /// <param name="dt">DataTabled, das gespeichert werden soll.</param>
    /// <param name="schema">Das Schema, in das gespeichert werden soll.</param>
    /// <returns>Ob das Speichern erfolgreich war.</returns>
    public bool UpdateDataTable(DataTable dt, string schema)
    {
      OracleCommandBuilder cmdb = null;
      OracleDataAdapter odap = null;
      OracleConnection con = null;
      try
      {
        con = OpenConnection();
        string sqlText = string.Format("SELECT * FROM {0}.{1}", schema.ToUpper(), dt.TableName.ToUpper());
        // The command builder derives INSERT, UPDATE and DELETE statements from this SELECT. The
        // table therefore needs a primary key for updates and deletes. The DataTable's TableName
        // must equal the database table name.
        odap = new OracleDataAdapter(sqlText, con);
        odap.MissingSchemaAction = MissingSchemaAction.AddWithKey;
        odap.SelectCommand.Transaction = _transaction;
        // Commands generieren
        cmdb = new OracleCommandBuilder(odap);
        dt.EndInit();
        odap.Update(dt);
        // Marks all rows unchanged after a successful write, so a second call writes nothing
        // again.
        dt.AcceptChanges();
        return true;
      }
      finally
      {
        if (odap.IsNotNull())
          odap.Dispose();

        if (cmdb.IsNotNull())
          cmdb.Dispose();

        CloseConnection(ref con);
      }
    }

    /// <summary>
    /// Schreibt ein DataSet auf die Datenbank.
    /// </summary>
    /// <param name="ds">DataSet, das gespeichert werden soll.</param>
    /// <returns>Ob das Speichern erfolgreich war.</returns>
    public bool UpdateDataSet(DataSet ds)
    {
      try
      {
        // die eigentlichen update-routinen in die Methode auslagern, die für die Art der Verbindung am besten geeignet ist
        foreach (DataRelation drl in ds.Relations)
        {
          UpdateDataTable(drl.ParentTable);
          UpdateDataTable(drl.ChildTable);
        };

        // Any tables still holding changes, including those without relations, are written
        // afterwards.
        if (ds.GetChanges().IsNotNull())
        {
          foreach (DataTable dt in ds.Tables)
            UpdateDataTable(dt);
        };

        return true;
      }
      finally
      {
      }
    }

    /// <summary>
    /// Prüft, ob eine Spalte vorhanden ist.
    /// </summary>
    /// <param name="tableName">Tabellenname.</param>
    /// <param name="columnName">Spaltenname.</param>
    /// <param name="schema">Schema, in dem die Tabelle steht.</param>
    /// <returns>Ob die Spalte vorhanden ist.</returns>
    public bool ColumnExists(string tableName, string columnName, string schema = "")
    {
      DataTable dt = GetSchemaTable(tableName, schema);
      // The name is put inside a RowFilter string literal, and matching follows the DataView's
      // case rules. A name with a quote in it breaks the filter expression.
      dt.DefaultView.RowFilter = string.Format("ColumnName = '{0}'", columnName);
      return (dt.DefaultView.Count > 0);
    }

    /// <summary>
    /// Gibt den .Net-Datentyp der gewünschten Spalte zurück.
    /// </summary>
    /// <param name="tableName">Tabelle, in der gesucht wird.</param>
    /// <param name="columnName">Spalte, die gesucht wird.</param>
    /// <param name="schema">Schema der Tabelle.</param>
    /// <returns>Den .Net-Datentyp der Spalte.</returns>
    public string GetColumnDataType(string tableName, string columnName, string schema = "")
    {
      DataTable dt = GetSchemaTable(tableName, schema);
      dt.DefaultView.RowFilter = string.Format("ColumnName = '{0}'", columnName);
      if (dt.DefaultView.Count == 0)
        throw new Exception("Die Spalte " + columnName + " ist nicht vorhanden.");
      // Returns the CLR type name, for example "System.Decimal". CreateSqlValue switches on these
      // names.
      return ((Type)dt.DefaultView[0]["DataType"]).FullName;
    }

    /// <summary>
    /// Gibt einige Tabelleninfos aus.
    /// </summary>
    /// <param name="tableName">Der Tabellenname.</param>
    /// <param name="schema">Schema, in der sich die Tabelle befindet.</param>
    /// <returns>Ein ITableInfo-Objekt, das die Informationen enthält.</returns>
    public ITableInfo GetTableInfo(string tableName, string schema = "")
    {
      DataTable dt = GetSchemaTable(tableName, schema);
      if (dt.IsNull())
        return null;

      DataTools.TableInfo tabInfo = new DataTools.TableInfo { TableName = tableName, TableSchema = schema };

      // Infos aus dem Schema generieren.    
      int fieldPosition = 0;
      foreach (DataRow dr in dt.Rows)
      {
        var colInfo = new DataTools.ColumnInfo
        {
          ColumnName = dr.GetString("ColumnName"),
          AllowNull = dr.GetBoolean("AllowDBNull"),
          ColumnSize = dr.GetInt32("ColumnSize"),
          DataTypeFullName = dr.GetString("DataType"),
          Position = fieldPosition
        };
        switch (colInfo.DataTypeFullName)
        {
          // For decimals, ColumnSize is replaced by precision and scale. NUMBER(12,2) becomes size
          // 12 with 2 decimal places.
          case "System.Decimal":
            colInfo.ColumnSize = dr.GetInt32("NumericPrecision");
            colInfo.ColumnDecimalPlaces = dr.GetInt32("NumericScale");
            break;
          default:
            // Non-string types listed as geometry types are reduced to the generic name
            // "geometry".
            if (colInfo.DataTypeFullName != typeof(string).FullName && DataTypeNames.GeometryTypeFullNames.Contains(colInfo.DataTypeFullName.ToLower()))
              colInfo.DataTypeFullName = "geometry";
            break;
        }

        tabInfo.ColumnInfos.Add(colInfo);

        fieldPosition++;
      }
      return tabInfo;
    }

    /// <summary>
    /// Gibt die Größe einer Tabelle zurück.
    /// </summary>
    /// <param name="tableName">Der Tabellenname.</param>
    /// <param name="schema">Schema der Tabelle.</param>
    /// <returns>Die Größe der Tabelle im Speicher.</returns>
    public string GetTableSize(string tableName, string schema = "")
    {
      // Reads USER_SEGMENTS, so only segments of the current user count, and the schema argument
      // is not used. Rounds up to whole KB: 1500 bytes gives "2 KB". With no segment the result is
      // " KB".
      string sqlText = string.Format("SELECT CEIL(BYTES / 1024 ) FROM USER_SEGMENTS WHERE  SEGMENT_NAME = {0}", HQ(tableName.ToUpper()));
      return string.Format("{0} KB", ExecuteScalar(sqlText));
    }

    /// <summary>
    /// Ermittelt die Spaltennamen aller primary keys
    /// </summary>
    /// <param name="tableName">Name der Tabelle, zu der die Spalten geladen werden sollen</param>
    /// <param name="schema">Schema der Tabelle</param>
    /// <returns>Eine Liste aller ermittelten Spaltennamen</returns>
    public List<string> GetPrimaryKeyColumnNames(string tableName, string schema = "")
    {
      string sqlText = string.Format("SELECT COLS.COLUMN_NAME FROM ALL_CONSTRAINTS CONS, ALL_CONS_COLUMNS COLS WHERE COLS.TABLE_NAME = {0} AND COLS.OWNER = {1} AND CONS.CONSTRAINT_TYPE = 'P' AND CONS.CONSTRAINT_NAME = COLS.CONSTRAINT_NAME AND CONS.OWNER = COLS.OWNER ORDER BY COLS.TABLE_NAME, COLS.POSITION", HQ(tableName.ToUpper()), HQ(GetSchema(schema).ToUpper()));
      return GetList(sqlText);
    }

    /// <summary>
    /// Ermittelt die Spaltennamen aller primary keys, die im angegebenen Index enthalten sind.
    /// </summary>
    /// <param name="idxInfo">Der Index, in dem die gewünschten Primärschlüssel stehen.</param>
    /// <returns>Eine Liste aller ermittelten Spaltennamen</returns>
    public List<string> GetPrimaryKeyColumnNames(IIndexInfo idxInfo)
    {
      throw new NotImplementedException();
    }

    public bool IndexExists(IIndexInfo idxInfo)
    {
      throw new NotImplementedException();
    }

    /// <summary>
    /// Prüft, ob eine Datenbank vorhanden ist.
    /// </summary>
    /// <param name="dataBaseName">Der DB-Name, der geprüft wird.</param>
    /// <returns>Ob die Datenbank vorhanden ist.</returns>
    public bool DataBaseExists(string dataBaseName)
    {
      throw new NotImplementedException();
    }

    /// <summary>
    /// Lädt ein Tabellenschema in das Datenbanksystem.
    /// </summary>
    /// <param name="table">Das gewünschte Tabellenschema.</param>
    public void CreateTable(DataTable table)
    {
      DataTools.TableInfo tinfo = new DataTools.TableInfo { TableName = table.TableName };

      foreach (DataColumn col in table.Columns)
      {
        tinfo.ColumnInfos.Add(ColumnInfoFromColumn(col));
      }
      CreateTable(tinfo);
    }

    public void CreateTable(DataTable table, ref List<string> colList)
    {
      DataTools.TableInfo tinfo = new DataTools.TableInfo { TableName = table.TableName };
      foreach (DataColumn col in table.Columns)
      {
        // Only columns named in colList are created. Each match is removed from colList, so
        // afterwards it holds the names that were not found in the table. Matching is exact and
        // case-sensitive.
        for (int i = colList.Count - 1; i >= 0; i--)
        {
          if (colList[i] == col.ColumnName)
          {
            tinfo.ColumnInfos.Add(ColumnInfoFromColumn(col));
            colList.RemoveAt(i);
            break;
          }
        }
      }
      CreateTable(tinfo);
    }

    /// <summary>
    /// Lädt ein Tabellenschema in das Datenbanksystem.
    /// </summary>
    /// <param name="tabInfo">Das gewünschte Tabellenschema, das hier angelegt wird.</param>
    public void CreateTable(ITableInfo tabInfo)
    {
      string tableName = tabInfo.TableName;
      // Column definitions are joined as built. Column order follows ColumnInfos.
      string columnCommands = (from c in tabInfo.ColumnInfos select GetColumnCommand(c, true)).ToArray().Join();
      string sqlText = string.Format("CREATE TABLE {0}.{1} ({2})", GetSchema(tabInfo.TableSchema).ToUpper(), tableName.ToUpper(), columnCommands);
      ExecuteNonQuery(sqlText);
    }

    /// <summary>
    /// Löscht eine Oracle-Tabelle.
    /// </summary>
    /// <param name="tableName">Der zu löschende Tabellenname.</param>
    /// <param name="schema">Das Schema, in dem sich die Tabelle befindet.</param>
    public void DropTable(string tableName, string schema = "")
    {
      if (!tableName.IsEmpty())
      {
        // Only base tables are dropped. A view of the same name is left alone.
        if (TableExistsBase(tableName, schema))
        {
          // PURGE drops the table without keeping it in the recycle bin, and CASCADE CONSTRAINTS
          // also removes foreign keys in other tables that point to it. Errors are ignored.
          string sqlText = string.Format("DROP TABLE {0}.{1} CASCADE CONSTRAINTS PURGE", GetSchema(schema).ToUpper(), tableName.ToUpper());
          ExecuteNonQuery(sqlText, true);
        }
      }
    }

    /// <summary>
    /// Erzeugt eine Sicht.
    /// </summary>
    /// <param name="viewInfo">Informationen über die zu erzeugende Sicht</param>
    public void CreateView(IViewInfo viewInfo)
    {
      if (!viewInfo.ViewName.IsEmpty() && !viewInfo.ViewSql.IsEmpty())
      {
        // An existing view of the same name is dropped first, so creating an existing view
        // replaces it instead of failing.
        DropView(viewInfo);
        string sqlText = string.Format("CREATE VIEW {0}.{1} AS {2}", GetSchema(viewInfo.ViewSchema).ToUpper(), viewInfo.ViewName.ToUpper(), viewInfo.ViewSql);
        ExecuteNonQuery(sqlText);
      }
    }

    /// <summary>
    /// Löscht eine Sicht.
    /// </summary>
    /// <param name="viewInfo">Informationen über die zu löschende View</param>
    public void DropView(IViewInfo viewInfo)
    {
      if (!viewInfo.ViewName.IsEmpty())
      {
        DropView(viewInfo.ViewName, viewInfo.ViewSchema);
      }
    }

    /// <summary>
    /// Löscht eine Sicht.
    /// </summary>
    /// <param name="viewName">Name der zu löschenden View</param>
    /// <param name="schema">Schema der Tabelle</param>
    public void DropView(string viewName, string schema = "")
    {
      if (!viewName.IsEmpty())
      {
        if (TableExistsView(viewName, schema))
        {
          // Errors while dropping the view are ignored.
          string sqlText = string.Format("DROP VIEW {0}.{1} CASCADE CONSTRAINTS", GetSchema(schema).ToUpper(), viewName.ToUpper());
          ExecuteNonQuery(sqlText, true);
        }
      }
    }

    /// <summary>
    /// Fügt einen Spalte zu einer Tabelle hinzu.
    /// </summary>
    /// <param name="tableName">Tabelle, zu der die Spalte hinzugefügt werden soll.</param>
    /// <param name="columnInfo">Spalte, die hinzugefügt werde soll.</param>
    /// <param name="schema">Schema der Tabelle.</param>
    public void AddColumn(string tableName, IColumnInfo columnInfo, string schema = "")
    {
      string sqlText = string.Format("ALTER TABLE {0}.{1} ADD {2}", GetSchema(schema).ToUpper(), tableName.ToUpper(), GetColumnCommand(columnInfo, true));
      ExecuteNonQuery(sqlText);
    }

    public void DropColumn(string tableName, string columnName, string schema = "")
    {
      // The column name is used as given, not upper-cased, unlike table and schema.
      string sqlText = string.Format("ALTER TABLE {0}.{1} DROP COLUMN {2}", GetSchema(schema).ToUpper(), tableName.ToUpper(), columnName);
      ExecuteNonQuery(sqlText);
    }

    public void AlterColumn(string tableName, IColumnInfo columnInfo, string schema = "")
    {
      string sqlText = string.Format("ALTER TABLE {0}.{1} ALTER COLUMN {2}", GetSchema(schema).ToUpper(), tableName.ToUpper(), GetColumnCommand(columnInfo, true));
      ExecuteNonQuery(sqlText);
    }

    public void CreateIndex(IIndexInfo idxInfo)
    {
      throw new NotImplementedException();
    }

    public void DropIndex(IIndexInfo idxInfo)
    {
      throw new NotImplementedException();
    }

    /// <summary>
    /// Legt eine Datenbank im Datenbanksystem an.
    /// </summary>
    /// <param name="dataBaseName">Der gewünschte Datenbankname.</param>
    public void CreateDataBase(string dataBaseName)
    {
      throw new NotImplementedException();
    }

    public void CreateRelationShip(IRelationShipInfo relInfo)
    {
      throw new NotImplementedException();
    }

    /// <summary>
    /// Löscht eine Beziehung.
    /// </summary>
    /// <param name="relInfo">Der zu löschende Beziehungsdatensatz.</param>
    public void DropRelationShip(IRelationShipInfo relInfo)
    {
      throw new NotImplementedException();
    }

    /// <summary>
    /// Löscht Beziehungen.
    /// </summary>
    /// <param name="relInfos">Die zu löschenden Beziehungsdatensätze.</param>
    public void DropRelationShip(List<IRelationShipInfo> relInfos)
    {
      throw new NotImplementedException();
    }

    /// <summary>
    /// Prüft, ob die Beziehung besteht.
    /// </summary>
    /// <param name="relInfo">Die zu prüfende Beziehung.</param>
    /// <returns>Ob die Beziehung existiert.</returns>
    public bool RelationShipExists(IRelationShipInfo relInfo)
    {
      throw new NotImplementedException();
    }

    public void CreateTrigger(ITriggerInfo trigInfo)
    {
      throw new NotImplementedException();
    }

    public void DropTrigger(ITriggerInfo trigInfo)
    {
      throw new NotImplementedException();
    }

    public void CreateStoredProcedure(IStoredProcedureInfo procInfo)
    {
      throw new NotImplementedException();
    }

    public void DropStoredProcedure(IStoredProcedureInfo procInfo)
    {
      throw new NotImplementedException();
    }

    public void CreateFunction(IFunctionInfo info)
    {
      throw new NotImplementedException();
    }

    public void DropFunction(IFunctionInfo info)
    {
      throw new NotImplementedException();
    }

    public string DefaultSchema()
    {
      return ExecuteScalar("SELECT SYS_CONTEXT('USERENV', 'CURRENT_SCHEMA') FROM DUAL").ConvertToString("");
    }

    /// <summary>
    /// Bemüht sich herauszufinden, wie das SchemaName der gewünschten Tabelle lautet.
    /// </summary>
    /// <param name="tableName">Der zu prüfenden Tabellenname.</param>
    /// <returns>Das gefundene SchemaName. Wurde nichts gefunden, wird das Default-Schema zurückgegeben.</returns>
    public string GetSchemaName(string tableName)
    {
      // Objects owned by the connected user win. If the name exists there, the current schema is
      // returned without looking at other owners.
      string sqlText = string.Format("Select Count(*) From (SELECT TABLE_NAME objName FROM USER_TABLES UNION SELECT View_Name objName FROM USER_VIEWS) WHERE objName = {0}", HQ(tableName.ToUpper()));

      if (ExecuteScalar(sqlText).ConvertToInt(-1) > 0)
      {
        return DefaultSchema();
      }
      // Otherwise the owner of the first matching table or view in ALL_OBJECTS is taken. If none
      // is found, the default schema is returned.
      sqlText = string.Format("SELECT OWNER FROM ALL_OBJECTS WHERE OBJECT_TYPE IN ('TABLE', 'VIEW') AND OBJECT_NAME = {0}", HQ(tableName.ToUpper()));
      string res = Convert.ToString(ExecuteScalar(sqlText));
      return res.IsNotEmpty() ? res : DefaultSchema();
    }

    /// <summary>
    /// Erzeugt eine neue Tabelle und fügt die Daten des DataTables ein.
    /// </summary>
    /// <param name="dataTable">Das DataTable, welches die Daten enthält.</param>
    /// <param name="tableName">Der Tabellenname der zu erstellenden Tabelle.</param>
    /// <returns>Ob die Operation erfolgreich war.</returns>
    public bool CreateTableFromDatatableWithContent(DataTable dataTable, string tableName)
    {
      return CreateTableFromDatatableWithContent(dataTable, tableName, DefaultSchema());
    }

    public bool CreateTableFromDatatableWithContent(DataTable dataTable, string tableName, string tableSchema)
    {
      OracleConnection con = null;

      try
      {
        con = OpenConnection();

        //Create Table
        OracleTableCreator oracleTableCreator = new OracleTableCreator();
        oracleTableCreator.Connection = con;
        oracleTableCreator.DestinationTableName = tableName;
        oracleTableCreator.DestinationTableSchema = tableSchema;

        bool result = oracleTableCreator.CreateFromDataTable(dataTable) > 0;

        // Insert Values: 
        DataTable tab = GetDataTable(tableName, tableSchema, "");

        // Import statt neuer Zeille, importiert vorhandene Zeile
        foreach (DataRow dr in dataTable.Rows)
          tab.ImportRow(dr);

        UpdateDataTable(tab, tableSchema);

        return result;
      }
      finally
      {
        CloseConnection(ref con);
      }
    }

    /// <summary>
    /// Sucht das Schema aus den verschiedenen Angaben heraus.
    /// </summary>
    /// <param name="schema">Gewünschtes Schema. Ist es leer, wird das Schema der Einstellungen bzw. der Benutzername verwendet.</param>
    public string GetSchema(string schema)
    {
      // Precedence: an explicit schema, then the schema from the settings, then the login user
      // name. With integrated security and no schema the current schema of the session is used.
      if (schema.IsNotEmpty()) return schema;
      if (_dbSettings.Schema.IsNotEmpty()) return _dbSettings.Schema;
      if (_dbSettings.IntegratedSecurity) return DefaultSchema();
      return _dbSettings.UserName;
    }

    /// <summary>
    /// Setzt einen String in gültige Anführungszeichen für SQL-Statements
    /// </summary>
    /// <param name="value">Der zu transformierende String.</param>
    /// <returns>Der String in gültigen Anführungszeichen für SQL-Statements.</returns>
    public string HQ(string value)
    {
      // Wraps a value in single quotes and doubles any quote inside it. For example, it's becomes
      // 'it''s', so the value cannot end the SQL literal early.
      return string.Format("'{0}'", value.Replace("'", "''"));
    }

    /// <summary>
    /// Überführt einen String in einen nach Standards korrekten Datumsstring für SQL.
    /// </summary>
    /// <param name="value">Zeichenfolge, die als Datum interpretiert wird.</param>
    /// <returns>ein Datum im standardkonformen Format zwischen einfachen Anführungszeichen oder die Zahl 0, wenn nicht interpretierbar</returns>
    public string HandleDate(string value)
    {
      try
      {
        // Parsing uses the current culture. The result is an ISO date literal, for example
        // '2020-03-01', without a time part.
        DateTime date = Convert.ToDateTime(value);
        return date.ToString("'yyyy-MM-dd'");
      }
      catch (Exception)
      {
        // An unparsable value yields the unquoted number 0, not NULL.
        return "0";
      }
    }

    /// <summary>
    /// Gibt den Spaltennamen unverändert zurück
    /// </summary>
    /// <param name="value">Name der Spalte</param>
    /// <returns>Name der Spalte</returns>
    public string HandleColumnName(string value)
    {
      return value;
    }

    /// <summary>
    /// Wandelt einen String in einen dem Datenbanksystem passenden SQL-String.
    /// </summary>
    /// <param name="tabName">Tabellenname.</param>
    /// <param name="colName">Spaltenname.</param>
    /// <param name="val">Der zu transformierende Wert.</param>
    /// <returns>Wert für das SQL-Statement, der diesem Wert, nach der Behandlung des Datenbankclusters, entspricht.</returns>
    public string CreateSqlValue(string tabName, string colName, string val)
    {
      string sqlText = "";

      // One schema query against the default schema is made for every call. Unknown types throw
      // below.
      string dataType = GetColumnDataType(tabName, colName);

      switch (dataType)
      {
        case "System.String":
        case "System.Char":
          sqlText = HQ(val);
          break;
        case "System.Single":
        case "System.Decimal":
        case "System.Byte":
        case "System.Int16":
        case "System.Int32":
        case "System.Int64":
        case "System.Double":
          // Values are converted to double under the current culture, and a decimal comma becomes
          // a dot. "1,5" in a German culture gives 1.5. Non-numeric input becomes 0.
          if (val.IsNumeric())
            sqlText = Convert.ToDouble(val).ToString().Replace(",", ".");
          else
            sqlText = "0";
          break;
        case "System.Boolean":
          // Produces "True" or "False", not 1 or 0.
          sqlText = Convert.ToBoolean(val).ToString();
          break;
        case "System.DateTime":
          sqlText = HandleDate(val);
          break;
        default:
          throw new Exception(($"Unbekannter Datentyp {dataType}!"));
      }

      return sqlText;
    }

    /// <summary>
    /// Erstellt ein Spaltenobjekt basierend auf der Datenbankspalte.
    /// </summary>
    /// <param name="column">DataColumn Object mit allen wichtigen Infos</param>
    private IColumnInfo ColumnInfoFromColumn(DataColumn column)
    {
      DataTools.ColumnInfo ci = new DataTools.ColumnInfo
        {
          AllowNull = column.AllowDBNull,
          AutoValue = column.AutoIncrement,
          ColumnName = column.ColumnName,
          ColumnSize = column.MaxLength,
          DataTypeFullName = column.DataType.ToString(),
          DefaultValue = column.DefaultValue.ToString(),
          Position = column.Ordinal
        };

      return ci;
    }

    private string GetColumnCommand(IColumnInfo columnInfo, bool withDefault)
    {
      // A null column, or one missing its name or type, contributes an empty definition.
      if (columnInfo.IsNull() || columnInfo.ColumnName == "" || columnInfo.DataTypeFullName == "")
        return "";

      StringBuilder sbSql = new StringBuilder();
      // The column name is written unquoted and unchanged, so it is stored upper-cased by Oracle.
      sbSql.Append(string.Format("{0}", columnInfo.ColumnName));
      sbSql.Append(GetColumnType(columnInfo.DataTypeFullName, columnInfo.ColumnSize, columnInfo.ColumnDecimalPlaces));

      // The parts follow this fixed order: name, type, identity, NOT NULL, DEFAULT.
      if (columnInfo.AutoValue & withDefault)
      {
        sbSql.Append(" IDENTITY(1, 1)");
      }

      if (!columnInfo.AllowNull)
      {
        sbSql.Append(" NOT NULL ENABLE");
      }

      if (withDefault)
      {
        sbSql.Append(GetDefaultValue(columnInfo));
      }

      return sbSql.ToString();
    }

    private string GetColumnType(string dataTypeFullName, int columnsize, int columnDecimalPlaces)
    {
      // The column size is passed for both length arguments. Unicode from the settings decides
      // which character types SqlGetType produces.
      return OracleTableCreator.SqlGetType(dataTypeFullName, columnsize, columnsize, columnDecimalPlaces, _dbSettings.Unicode, null);
    }

    private string GetDefaultValue(IColumnInfo columnInfo)
    {
      if (columnInfo.IsNotNull() && columnInfo.DefaultValue.IsNotEmpty())
      {
        // Only string defaults are quoted. All other defaults are inserted as raw SQL text.
        string defaultValue = columnInfo.DataTypeFullName == typeof(string).FullName ? HQ(columnInfo.DefaultValue) : columnInfo.DefaultValue;
        return string.Format(" DEFAULT {0}", defaultValue);
      }
      else
      {
        return "";
      }
    }

    #endregion
  }
}
