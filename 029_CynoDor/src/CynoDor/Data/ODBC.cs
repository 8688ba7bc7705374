/*
 * Registers or removes a per-user ODBC data source for SQL Server under
 * HKEY_CURRENT_USER\Software\ODBC\ODBC.ini. The constructor fixes the data source name, server,
 * database, credentials and requested native client version from IDbSettings.
 * CreateOrDeleteDsnEntries then makes sure the registry branch exists, adds or removes the DSN
 * subkey and its entry under ODBC Data Sources, and on create writes the connection attributes.
 * GetSqlNativeClient picks the driver on first use by checking the system directory for the client
 * DLL; it may fall back to another version and leave a note in InfoMessage, which the public call
 * returns. DbConnSettings is a separate IDbSettings holder whose hash also serves as its AutoId.
 */
using System;
using System.Collections.Generic;
using System.Management;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.ComponentModel;
using CynoDor.Contracts.Data;

namespace CynoDor.Data
{
    [ComVisible(false)]
    public class Odbc
    {
        #region Member
        /// <summary>
        /// Used both as the start of generated DSN names and as the Description value written into
        /// the DSN.
        /// </summary>
        private const string PrefixOdbcname = "SQLServer";
        private const string RegSoftware = @"Software";
        private const string StrODBC = "ODBC";
        private const string RegODBC = @"Software\ODBC";
        private const string RegODBCIni = @"Software\ODBC\ODBC.ini";
        /// <summary>
        /// The leading backslash lets this be appended to the ODBC.ini path; CreateDsnFolder strips
        /// it to get the bare subkey name.
        /// </summary>
        private const string RegODBCDataSources = @"\ODBC Data Sources";
        private const string RegDatabase = @"Database";
        private const string RegDescription = @"Description";
        private const string RegDriver = @"Driver";
        private const string RegServer = @"Server";
        private const string RegTrustedConnection = @"Trusted_Connection";
        private const string RegUserName = @"User";
        private const string RegPassword = @"Password";

        /// <summary>
        /// Selects the branch in CreateOrDeleteDsnEntries; only Create also builds missing parent
        /// keys and writes the DSN attributes.
        /// </summary>
        public enum EntriesDo
        {
            Delete = 0,
            Create = 1
        };

        /// <summary>
        /// Stays null until GetSqlNativeClient takes its fallback path; CreateOrDeleteDsnEntries
        /// returns it as it stands.
        /// </summary>
        private string _InfoMessage;
        private string _ServerName;
        private string _DatabaseName;
        private string _OdbcName;
        private string _UserName;
        private string _Password;
        private string _Description;
        private bool _IntegratedSecurity;
        /// <summary>
        /// Zero means no usable version was requested; GetSqlNativeClient then replaces it with 10.
        /// </summary>
        private int _OdbcClientVersion;

        private string InfoMessage
        {
            get { return _InfoMessage; }
            set { _InfoMessage = value; }
        }

        /// <summary>
        /// Built on first access; the keys are the native client major versions 10 and 11 that
        /// GetSqlNativeClient checks.
        /// </summary>
        private Dictionary<int, SqlNativeClient> _SqlClients;

        private Dictionary<int, SqlNativeClient> SqlClients
        {
            get
            {
                if (_SqlClients == null)
                {
                    _SqlClients = new Dictionary<int, SqlNativeClient>()
                    {
                        {10, new SqlNativeClient()
                        {
                            Type = "SQL Server Native Client 10.0",
                            Dll = "sqlncli10.dll",
                        }
                    },
                    {11, new SqlNativeClient()
                        {
                            Type = "SQL Server Native Client 11.0",
                            Dll = "sqlncli11.dll",
                        }
                    }
                    };
                }
                return _SqlClients;
            }
        }

        private SqlNativeClient _sqlNativeClient;

        /// <summary>
        /// Resolves the driver once and caches it. The requested version is used if it is a known
        /// key and its DLL exists in the system directory. Otherwise 10 and then 11 are tried, and
        /// the first DLL found wins. Example: a request for 11 with only sqlncli10.dll present
        /// gives client 10 and a message naming both versions. With no request (0) the default 10
        /// is tried first and the message is set to empty. Throws when neither DLL is found; the
        /// cache stays null, so a later call tries again.
        /// </summary>
        private SqlNativeClient GetSqlNativeClient
        {
            get
            {
                if (_sqlNativeClient == null)
                {
                    // Captured before the default is applied, so a fallback message appears only
                    // when the caller asked for a specific version.
                    bool set_info = OdbcClientVersion > 0;

                    if (OdbcClientVersion == 0)
                    {
                        OdbcClientVersion = 10;
                    }

                    // ContainsKey covers versions such as 12, which pass the constructor's
                    // greater-than-9 test but have no entry in the map.
                    if (SqlClients.ContainsKey(OdbcClientVersion) &&
                        System.IO.File.Exists(System.IO.Path.Combine(Environment.SystemDirectory, SqlClients[OdbcClientVersion].Dll)))
                    {
                        _sqlNativeClient = SqlClients[OdbcClientVersion];
                    }
                    if (_sqlNativeClient == null)
                    {
                        for (int i = 10; i <= 11; i++)
                        {
                            if (System.IO.File.Exists(System.IO.Path.Combine(Environment.SystemDirectory, SqlClients[i].Dll)))
                            {
                                _sqlNativeClient = SqlClients[i];
                                if (set_info)
                                {
                                    InfoMessage = (string.Format("Native Client V{0} ist nicht installiert. Es wird daher Native Client V{1} verwendet.", OdbcClientVersion, i));
                                }
                                else
                                {
                                    InfoMessage = string.Empty;
                                }
                                break;
                            }
                        }
                    }
                    if (_sqlNativeClient == null)
                    {
                        throw new Exception("Es wurde kein passender SQL Server Native Client gefunden.");
                    }
                }
                return _sqlNativeClient;
            }
        }

        private class SqlNativeClient
        {
            public SqlNativeClient()
            {
            }

            private string _Type;
            public string Type
            {
                get { return _Type; }
                set { _Type = value; }
            }

            private string _Dll;
            public string Dll
            {
                get { return _Dll; }
                set { _Dll = value; }
            }
        }

        /// <summary>
        /// Only the parameter list can change after construction; the user name and password may be
        /// null.
        /// </summary>
        public class DbConnSettings : IDbSettings
        {
            private readonly string _server;
            private readonly string _database;
            private string _UserName;
            private string _Password;
            private bool _IntegratedSecurity;
            private List<IDbSettings.DbParameter> _AdditionalParameters;

            /// <summary>
            /// Runs before each public constructor, so the "dsn" entry is in the list before Dsn is
            /// assigned.
            /// </summary>
            private DbConnSettings()
            {
                _AdditionalParameters = new List<IDbSettings.DbParameter>()
                {
                    new IDbSettings.DbParameter("dsn", "")
                };
            }

            public DbConnSettings(string server, string database, string dsn) :this()
            {
                _server = server;
                _database = database;
                _IntegratedSecurity = true;
                Dsn = dsn;
            }

            public DbConnSettings(string server, string database, string username, string password, string dsn) : this()
            {
                _server = server;
                _database = database;
                // A null or empty user name selects Windows authentication.
                _IntegratedSecurity = username == null || username.Length == 0;
                _UserName = username;
                _Password = password;
                Dsn = dsn;
            }

            public string Server => _server ?? "";

            public string Database => _database ?? "";

            public string UserName => _UserName;

            public string Password => _Password;

            public string Dsn
            {
                get => this.GetParameter("dsn");
                private set => this.SetParameter("dsn", value);
            }

            public bool IntegratedSecurity => _IntegratedSecurity;

            public List<IDbSettings.DbParameter> AdditionalParameters => _AdditionalParameters;

            /// <summary>
            /// Derived from all six settings, so two instances with equal values share the same id.
            /// </summary>
            public int AutoId => GetHashCode();

            /// <summary>
            /// Both fields overlap at offset 0, so on little-endian platforms Int32 reads the low
            /// 32 bits of Int64. This truncates each long result back to an int without an overflow
            /// check.
            /// </summary>
            [StructLayout(LayoutKind.Explicit)]
            private struct HashCodeNoOverflow
            {
                [FieldOffset(0)]
                public Int64 Int64;
                [FieldOffset(0)]
                public Int32 Int32;
            }

            public override int GetHashCode()
            {
                checked
                {
                    // int überlauf wird unterdrückt gelassen
                    HashCodeNoOverflow code = new HashCodeNoOverflow();
                    code.Int32 = 17;
                    // Each step multiplies the truncated previous value by 23 as a long, which
                    // stays far inside the long range, so checked never throws. For example, the
                    // first step is 17 * 23 = 391 plus the server hash.
                    code.Int64 = code.Int32 * 23L + Server.GetHashCode();
                    code.Int64 = code.Int32 * 23L + (UserName ?? "").GetHashCode();
                    code.Int64 = code.Int32 * 23L + (Password ?? "").GetHashCode();
                    code.Int64 = code.Int32 * 23L + Database.GetHashCode();
                    code.Int64 = code.Int32 * 23L + IntegratedSecurity.GetHashCode();
                    code.Int64 = code.Int32 * 23L + (Dsn ?? "").GetHashCode();
                    return code.Int32;
                }
            }
        }
        #endregion

        #region CTOR & Dtor
        /// <summary>
        /// The DSN name and client version come from the "dsn" and "odbcclientversion" parameters
        /// of the settings.
        /// </summary>
        public Odbc(IDbSettings dbPath) :
            this(dbPath.Server, dbPath.Database, dbPath.GetParameter("dsn"), dbPath.UserName, dbPath.Password,
                dbPath.IntegratedSecurity, dbPath.GetParameter("odbcclientversion"))
        {
        }

        private Odbc(string svrName, string dbName, string odbcName, string username, string password,
            bool integratedsecurity, string odbcclientversion)
        {
            ServerName = svrName;
            DatabaseName = dbName;
            if (!string.IsNullOrEmpty(odbcName))
            {
                OdbcName = odbcName;
            }
            else
            {
                // Example: database Sales run by Windows user admin gives SQLServer_Sales_admin.
                OdbcName = string.Format("{0}_{1}_{2}", PrefixOdbcname, DatabaseName, Environment.UserName);
            }
            // Any name longer than 32 characters, given or generated, is cut to its first 32
            // characters.
            if (OdbcName.Length > 32)
            {
                OdbcName = OdbcName.Substring(0, 32);
            }
            Description = PrefixOdbcname;
            // Without a user name the Windows account name is stored; SetDsnAttributes writes it
            // only when integrated security is off.
            UserName = !string.IsNullOrEmpty(username) ? username : Environment.UserName;
            Password = password;
            IntegratedSecurity = integratedsecurity;
            int clientVersion;
            // Example: "11" gives 11, while "9", "" or "abc" give 0, which later becomes the
            // default 10.
            if (int.TryParse(odbcclientversion.Trim(), out clientVersion) && clientVersion > 9)
            {
                OdbcClientVersion = clientVersion;
            }
            else
            {
                OdbcClientVersion = 0;
            }
        }
        #endregion

        #region Properties
        private string ServerName
        {
            get { return _ServerName; }
            set { _ServerName = value; }
        }
        private string DatabaseName
        {
            get { return _DatabaseName; }
            set { _DatabaseName = value; }
        }
        private string OdbcName
        {
            get { return _OdbcName; }
            set { _OdbcName = value; }
        }
        private string UserName
        {
            get { return _UserName; }
            set { _UserName = value; }
        }
        private string Password
        {
            get { return _Password; }
            set { _Password = value; }
        }
        private string Description
        {
            get { return _Description; }
            set { _Description = value; }
        }
        private bool IntegratedSecurity
        {
            get { return _IntegratedSecurity; }
            set { _IntegratedSecurity = value; }
        }
        private int OdbcClientVersion
        {
            get { return _OdbcClientVersion; }
            set { _OdbcClientVersion = value; }
        }
        #endregion

        #region Public
        /// <summary>
        /// ODBC-Datenquellen erstellen
        /// </summary>
        public string CreateDsnEntries()
        {
            return CreateOrDeleteDsnEntries(EntriesDo.Create);
        }

        /// <summary>
        /// ODBC-Datenquellen erstellen oder löschen.
        /// Erstellt bei Bedarf Ordnerstruktur, trägt Datenquellenname ODBC.INI und ODBC Datenquellen ein.
        /// </summary>
        public string CreateOrDeleteDsnEntries(EntriesDo decision)
        {
            // Ordnerstruktur in der Registry erstellen
            if (decision == EntriesDo.Create)
            {
                // Zweig für ODBC Datenquellen erstellen, wenn noch nicht vorhanden
                CreateDsnFolder();

            }
            // On Delete, a missing DSN subkey makes DeleteSubKey throw; if ODBC.ini itself is
            // missing, this step is skipped.
            RegistryKey regkey = Registry.CurrentUser.OpenSubKey(RegODBCIni, true);

            if (regkey != null)
            {
                if (decision == EntriesDo.Create)
                {
                    regkey.CreateSubKey(OdbcName);

                }
                else if (decision == EntriesDo.Delete)
                {
                    regkey.DeleteSubKey(OdbcName);
                }
                regkey.Close();
            }
            // The data-source list maps the DSN name to the driver's display name. Reading
            // GetSqlNativeClient here on create picks the driver and sets InfoMessage before it is
            // returned.
            regkey = Registry.CurrentUser.OpenSubKey(@"Software\ODBC\ODBC.ini" + RegODBCDataSources, true);

            if (regkey != null)
            {
                if (decision == EntriesDo.Create)
                {
                    // Datenquellennamen eintragen
                    regkey.SetValue(OdbcName, GetSqlNativeClient.Type);
                }
                else if (decision == EntriesDo.Delete)
                {
                    // DeleteValue without the flag throws when the name is not listed.
                    regkey.DeleteValue(OdbcName);
                }
                regkey.Close();
            }

            // Einträge in der Registry setzen

            if (decision == EntriesDo.Create)
            {
                // Must follow the subkey creation above, because SetDsnAttributes writes only when
                // it can open that subkey.
                SetDsnAttributes();
            }
            return InfoMessage;
        }
        #endregion

        #region Private
        /// <summary>
        /// Creates Software\ODBC, then ODBC.ini, then ODBC Data Sources, each only if absent. The
        /// order matters because each step opens the key made by the step before it.
        /// </summary>
        private void CreateDsnFolder()
        {
            // Softwarezweig für ODBC erstellen, wenn noch nicht vorhanden
            if (Registry.CurrentUser.OpenSubKey(RegODBC, true) == null)
            {
                Registry.CurrentUser.OpenSubKey(RegSoftware, true).CreateSubKey(StrODBC);
            }
            // Schlüssel für INI-Datei erstellen, wenn nicht vorhanden
            if (Registry.CurrentUser.OpenSubKey(RegODBCIni, true) == null)
            {
                Registry.CurrentUser.OpenSubKey(RegODBC, true).CreateSubKey("ODBC.ini");
            }
            // Schlüssel für DsnName erstellen, wenn nicht vorhanden
            if (Registry.CurrentUser.OpenSubKey(@"Software\ODBC\ODBC.ini" + RegODBCDataSources, true) == null)
            {
                Registry.CurrentUser.OpenSubKey(RegODBCIni, true).CreateSubKey(RegODBCDataSources.Remove(0, 1));
            }
        }

        /// <summary>
        /// Writes the connection values into the DSN subkey, and does nothing if that subkey is
        /// missing. The Driver value is the client DLL file name, not the display name used in the
        /// data-source list.
        /// </summary>
        private void SetDsnAttributes()
        {
            // Registrypfad des Datenquellennamens
            string dsnPath = String.Format(@"{0}\{1}", RegODBCIni, OdbcName);
            RegistryKey regkey = Registry.CurrentUser.OpenSubKey(dsnPath, true);
            if (regkey != null)
            {
                regkey.SetValue(RegDatabase, DatabaseName);
                regkey.SetValue(RegDescription, Description);
                regkey.SetValue(RegDriver, GetSqlNativeClient.Dll);
                regkey.SetValue(RegServer, ServerName);
                if (IntegratedSecurity)
                {
                    regkey.SetValue(RegTrustedConnection, "Yes");
                    // Passing false lets absent values be skipped silently, so switching between
                    // modes leaves no stale credential entries.
                    regkey.DeleteValue(RegUserName, false);
                    regkey.DeleteValue(RegPassword, false);
                }
                else
                {
                    regkey.DeleteValue(RegTrustedConnection, false);
                    // The password is not kept in the DSN; it is supplied with the connection.
                    regkey.SetValue(RegUserName, UserName);
                    regkey.DeleteValue(RegPassword, false);
                }
                regkey.Close();
            }
        }
        #endregion
    }
}
