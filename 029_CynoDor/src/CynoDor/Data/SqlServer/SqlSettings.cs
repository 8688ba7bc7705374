/*
 * Holds SQL Server connection settings. Server, database and credentials are fixed at
 * construction, and every other option is a named string parameter in AdditionalParameters. The
 * typed properties read and write those parameters by name and convert the stored text to bool or
 * int. The private indexer builds a SqlClient connection string with or without the database.
 * SqlConnection and SqlServerConnection each return a new, unopened connection from it.
 * GetHashCode folds the identifying settings into a non-negative number that also serves as
 * AutoId.
 */
using System;
using System.Collections.Generic;
using CynoDor.Contracts.Data;
using System.Data.SqlClient;

namespace CynoDor.Data.SqlServer
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class SqlSettings : IDbSettings
    {


        // Variables
        private readonly string _server;
        private readonly string _database;

        private string _UserName;
        private string _Password;

        private bool _IntegratedSecurity;

        private List<IDbSettings.DbParameter> _AdditionalParameters;

        // Constructors
        protected SqlSettings()
        {
            // Seeds dsn as empty and unicode and multipleactiveresultsets as "True".
            // connectiontimeout, typesystemversion and odbcclientversion are not seeded, so their
            // getters fall back to the values they pass.
            this._AdditionalParameters = new List<IDbSettings.DbParameter>()
            {
                new IDbSettings.DbParameter("dsn", ""),
                new IDbSettings.DbParameter("unicode", true.ToString()),
                new IDbSettings.DbParameter("multipleactiveresultsets", true.ToString())
            };
        }


        /// <summary>
        /// Connection with windows authentification given
        /// server and database name
        /// </summary>
        public SqlSettings(string server, string database) : this()
        {
            _server = server;
            _database = database;

            // This constructor always selects Windows authentication, leaving UserName and
            // Password null.
            _IntegratedSecurity = true;
        }

        /// <summary>
        /// Connection with given server, database, user and password
        /// </summary>
        public SqlSettings(string server, string database, string sqlserverUser, string sqlserverPassword) : this()
        {
            _server = server;
            _database = database;

            // An empty user name selects Windows authentication. The given user and password are
            // still stored and included in the hash code, but the connection string ignores them.
            _IntegratedSecurity = (sqlserverUser.IsEmpty());
            _UserName = sqlserverUser;
            _Password = sqlserverPassword;
        }

        /// <summary>
        /// Connection with given server, database, user, password, dsn
        /// </summary>
        /// <param name="dsn">Needed for exporter (dsnless)</param>
        public SqlSettings(string server, string database, string sqlserverUser, string sqlserverPassword, string dsn) : this(server, database, sqlserverUser, sqlserverPassword)
        {
            // Dsn has a private setter, so only these constructors can change it. It is not
            // written into the connection string built below.
            this.Dsn = dsn;
        }

        /// <summary>
        /// Connection with given server, database, user, password, dsn, odbcclientversion
        /// </summary>
        /// <param name="dsn">Needed for exporter (dsnless)</param>
        /// <param name="odbcclientversion">Needed for exporter</param>
        public SqlSettings(string server, string database, string sqlserverUser, string sqlserverPassword, string dsn, int odbcclientversion) : this(server, database, sqlserverUser, sqlserverPassword, dsn)
        {
            this.OdbcClientVersion = odbcclientversion;
        }

        /// <summary>
        /// Server
        /// </summary>
        public string Server
        {
            // Getter
            get
            {
                // A null server reads as "", so the connection string and hash code never receive
                // null; Database behaves the same way.
                return _server is null ? "" : _server;
            }
        }

        /// <summary>
        /// Database
        /// </summary>
        public string Database
        {
            // Getter
            get
            {
                return _database is null ? "" : _database;
            }
        }

        public string UserName
        {
            // Getter
            get
            {
                return _UserName;
            }
        }

        public string Password
        {
            // Getter
            get
            {
                return _Password;
            }
        }

        /// <summary>
        /// Database type configuration name.
        /// </summary>
        public string Dsn
        {
            // Getter
            get
            {
                return this.GetParameter("dsn");
            }

            // Setter
            private set
            {
                this.SetParameter("dsn", value);
            }
        }

        /// <summary>
        /// Wenn UTF-8 Font genutzt
        /// </summary>
        public bool Unicode
        {
            // Getter
            get
            {
                // The stored text comes from bool.ToString, e.g. "True" or "False", and is
                // converted back here with true passed as the fallback.
                return this.GetParameter("unicode").ConvertTo<bool>(true);
            }

            // Setter
            set
            {
                this.SetParameter("unicode", value.ToString());
            }
        }

        /// <summary>
        /// MultipleActiveResultSets
        /// </summary>
        public bool MultipleActiveResultSets
        {
            // Getter
            get
            {
                return this.GetParameter("multipleactiveresultsets").ConvertTo<bool>(true);
            }

            // Setter
            set
            {
                this.SetParameter("multipleactiveresultsets", value.ToString());
            }
        }

        /// <summary>
        /// Verbindungstimeout
        /// </summary>
        public int ConnectionTimeout
        {
            // Getter
            get
            {
                // Because connectiontimeout is not seeded, this returns 15 until a value has been
                // set.
                return this.GetParameter("connectiontimeout").ConvertTo<int>(15);
            }

            // Setter
            set
            {
                this.SetParameter("connectiontimeout", value.ToString());
            }
        }

        public string TypeSystemVersion
        {
            // Getter
            get
            {
                return this.GetParameter("typesystemversion");
            }

            // Setter
            set
            {
                this.SetParameter("typesystemversion", value);
            }
        }

        public int OdbcClientVersion
        {
            // Getter
            get
            {
                // Set only by the six-argument constructor or this setter; the fallback passed is
                // 0. It is not used in the connection string.
                return this.GetParameter("odbcclientversion").ConvertTo<int>(0);
            }

            // Setter
            set
            {
                this.SetParameter("odbcclientversion", value.ToString());
            }
        }

        /// <summary>
        /// Connection String
        /// </summary>
        /// <param name="withDb">wahr falls verbindung mit Datenbank, falsch ohne
        /// </param>
        [System.Runtime.CompilerServices.IndexerName("GetConnString")]
        private string this[bool withDb]
        {
            // Getter
            get
            {
                var builder = new SqlConnectionStringBuilder();

                // With SQL login, UserName and Password are copied as stored.
                if (IntegratedSecurity)
                {
                    builder.IntegratedSecurity = true;
                }
                else
                {
                    builder.UserID = UserName;
                    builder.Password = Password;
                }

                builder.DataSource = Server;
                if (withDb)
                {
                    builder.InitialCatalog = Database;
                }
                builder.ConnectTimeout = ConnectionTimeout;
                builder.MultipleActiveResultSets = MultipleActiveResultSets;
                // The type system version is written only when one has been set; otherwise the
                // builder keeps its default.
                if (StringExtensions.IsNotEmpty(TypeSystemVersion))
                {
                    builder.TypeSystemVersion = TypeSystemVersion;
                }
                return builder.ConnectionString;
            }
        }
        // SqlConnection
        /// <summary>
        /// SqlConnection mit Datenbank
        /// </summary>
        public SqlConnection SqlConnection
        {
            // Getter
            get
            {
                // Every read creates a new SqlConnection, which the caller must open and dispose.
                return new SqlConnection(this[true]);
            }
        }

        // SqlServerConnection
        /// <summary>
        /// SqlConnection zum Server ohne Datenbank
        /// </summary>
        public SqlConnection SqlServerConnection
        {
            // Getter
            get
            {
                return new SqlConnection(this[false]);
            }
        }

        /// <summary>
        /// Windows-Authentifizierung
        /// </summary>
        public bool IntegratedSecurity
        {
            // Getter
            get
            {
                return _IntegratedSecurity;
            }
        }

        // AdditionalParameters
        /// <summary>
        /// Zusätzliche Parameter für Connection String
        /// </summary>
        public List<IDbSettings.DbParameter> AdditionalParameters
        {
            // Getter
            get
            {
                return _AdditionalParameters;
            }
        }

        // AutoId
        /// <summary>
        /// Id des Datenbank-Settings
        /// </summary>
        public int AutoId
        {
            // Getter
            get
            {
                // AutoId is the hash code, so two instances with the same identifying settings get
                // the same AutoId.
                return GetHashCode();
            }
        }

        // GetHashCode
        /// <summary>
        /// Hash Code des Datenbanksettings
        /// </summary>
        public override int GetHashCode()
        {
            // The arithmetic runs in long: at most about 2^31 times 23 plus 2^31, which fits
            // easily, so checked never trips. Wrapping into 32 bits happens through the
            // overlapping struct instead.
            checked
            {
                var hashcode = new HashCodeNoOverflow
                {
                    Int32 = 17
                };

                // Each step multiplies the previous 32-bit value by 23 and adds the next field's
                // hash. The first step gives 17 * 23 = 391 plus the server's hash, and only the
                // low 32 bits are kept for the next step.
                hashcode.Int64 = hashcode.Int32 * 23L + (long)Server.GetHashCode();
                hashcode.Int64 = hashcode.Int32 * 23L + (long)(UserName ?? "").GetHashCode();
                hashcode.Int64 = hashcode.Int32 * 23L + (long)(Password ?? "").GetHashCode();
                hashcode.Int64 = hashcode.Int32 * 23L + (long)Database.GetHashCode();
                hashcode.Int64 = hashcode.Int32 * 23L + (long)IntegratedSecurity.GetHashCode();
                hashcode.Int64 = hashcode.Int32 * 23L + (long)OdbcClientVersion.GetHashCode();
                hashcode.Int64 = hashcode.Int32 * 23L + (long)Dsn.GetHashCode();
                // Math.Abs makes the final value non-negative.
                return Math.Abs(hashcode.Int32);
            }
        }

        /// <summary>
        /// Both fields start at offset 0, so writing Int64 and then reading Int32 returns the low
        /// 32 bits on little-endian hardware, truncating without an overflow check.
        /// </summary>
        [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)]
        private struct HashCodeNoOverflow
        {
            // must be same size as int

            [System.Runtime.InteropServices.FieldOffset(0)]
            public long Int64;

            [System.Runtime.InteropServices.FieldOffset(0)]
            public int Int32;
        }
    }
}
