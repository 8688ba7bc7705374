/*
 * Holds SQL Server connection settings and builds a SqlClient connection string from them on
 * demand, caching the result. Every setter clears the cache, so the next read of ConnectionString
 * rebuilds it from the current values. GetEntityConnectionString wraps that same string in an
 * Entity Framework connection string for a given metadata value.
 */
using System.Data.SqlClient;

namespace CynoDor.Data.SqlServer
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class SqlConnectionInfo
    {
        
        private string _dataSource;

        private string _initialCatalog;

        private bool _integratedSecurity;

        private string _password;

        private string _userID;

        // Verbindungszeit in Sekunden
        private int _connectTimeout;

        /// <summary>
        /// A null value means the string has not been built yet or was invalidated by a setter.
        /// </summary>
        private string _connectionString;

        public SqlConnectionInfo(string dataSrc, string initCatalog)
        {
            this.DataSource = dataSrc;
            this.InitialCatalog = initCatalog;
        }

        /// <summary>
        /// IntegratedSecurity stays false here, so the presence of a user name decides the login
        /// mode in ConnectionString.
        /// </summary>
        public SqlConnectionInfo(string dataSrc, string initCatalog, string usrID, string pwd) : this(dataSrc, initCatalog)
        {
            this.UserID = usrID;
            this.Password = pwd;
        }

        public string DataSource
        {
            get
            {
                return _dataSource;
            }
            set
            {
                _dataSource = value;
                // Clearing the cache forces ConnectionString to rebuild on its next read; the
                // other setters below do the same.
                ConnectionString = null;
            }
        }

        public string InitialCatalog
        {
            get
            {
                return _initialCatalog;
            }
            set
            {
                _initialCatalog = value;
                ConnectionString = null;
            }
        }

        public bool IntegratedSecurity
        {
            get
            {
                return _integratedSecurity;
            }
            set
            {
                _integratedSecurity = value;
                ConnectionString = null;
            }
        }

        public string Password
        {
            get
            {
                return _password;
            }
            set
            {
                _password = value;
                ConnectionString = null;
            }
        }

        public string UserID
        {
            get
            {
                return _userID;
            }
            set
            {
                _userID = value;
                ConnectionString = null;
            }
        }

        public int ConnectTimeout
        {
            get
            {
                // Zero counts as unset and is replaced by 5 seconds on first read, so setting 0
                // also yields 5. Storing the 5 goes to the field directly and leaves the cached
                // string alone.
                if (_connectTimeout == 0)
                {
                    _connectTimeout = 5;
                }
                return _connectTimeout;
            }
            set
            {
                _connectTimeout = value;
                ConnectionString = null;
            }
        }

        public string ConnectionString
        {
            get
            {
                if (_connectionString == null)
                {
                    // Without a data source nothing is built or cached, so this check runs again
                    // on every read until DataSource is set.
                    if (string.IsNullOrEmpty(DataSource))
                    {
                        return "";
                    }

                    var csb = new SqlConnectionStringBuilder();
                    csb.DataSource = DataSource;
                    if (string.IsNullOrEmpty(InitialCatalog) == false)
                    {
                        csb.InitialCatalog = InitialCatalog;
                    }

                    // SQL login is used only when IntegratedSecurity is false and a user name is
                    // present. Otherwise Windows authentication is chosen, so IntegratedSecurity
                    // false with an empty UserID still yields Integrated Security=True.
                    if (IntegratedSecurity == false && string.IsNullOrEmpty(UserID) == false)
                    {
                        csb.IntegratedSecurity = false;
                        csb.UserID = UserID;
                        if (string.IsNullOrEmpty(Password) == false)
                        {
                            csb.Password = Password;
                        }
                    }
                    else
                    {
                        csb.IntegratedSecurity = true;
                    }

                    // The getter turns 0 into 5, so this check skips only negative timeouts, which
                    // leave the builder's own default in place.
                    if (ConnectTimeout > 0)
                    {
                        csb.ConnectTimeout = ConnectTimeout;
                    }
                    // Multiple active result sets are always switched on, whatever the other
                    // settings are.
                    csb.MultipleActiveResultSets = true;

                    _connectionString = csb.ToString();
                }
                return _connectionString;
            }
            private set
            {
                _connectionString = value;
            }
        }

        public string GetEntityConnectionString(string metadata)
        {
            // The provider name is fixed to SqlClient. When DataSource is empty, the provider
            // connection string inside is "".
            var csb = new System.Data.EntityClient.EntityConnectionStringBuilder();
            csb.Provider = "System.Data.SqlClient";
            csb.ProviderConnectionString = this.ConnectionString;
            csb.Metadata = metadata;
            return csb.ToString();
        }
    }

}
