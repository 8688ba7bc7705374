using System.Collections.Generic;
using System.Data.Sql;
using System.Data.SqlClient;

namespace CynoDor.Data
{
    /// <summary>
    /// SQL-Server und ihre Datenbanken für die Auswahllisten (SQLServerChooser, SQLDataBaseChooser).
    /// </summary>
    public class SQLServer
    {
        /// <summary>
        /// Die im Netz sichtbaren SQL-Server als "Server" bzw. "Server\Instanz".
        /// </summary>
        public static List<string> GetSqlServerList()
        {
            var result = new List<string>();
            System.Data.DataTable sources;
            try
            {
                sources = SqlDataSourceEnumerator.Instance.GetDataSources();
            }
            catch (System.NotImplementedException)
            {
                // Mono has no SQL Server browsing: no server is listed, the name is typed in.
                return result;
            }
            foreach (System.Data.DataRow row in sources.Rows)
            {
                string instance = row["InstanceName"].ToString();
                result.Add(string.IsNullOrEmpty(instance) ? row["ServerName"].ToString() : row["ServerName"] + "\\" + instance);
            }
            return result;
        }

        /// <summary>
        /// Die Datenbanken des Servers, angemeldet mit Windows-Authentifizierung.
        /// </summary>
        public static List<string> GetDatabaseList(string serverName)
        {
            return GetDatabaseList(new SqlConnectionStringBuilder { DataSource = serverName, IntegratedSecurity = true });
        }

        /// <summary>
        /// Die Datenbanken des Servers, angemeldet mit SQL-Server-Benutzer und Passwort.
        /// </summary>
        public static List<string> GetDatabaseList(string serverName, string userID, string password)
        {
            return GetDatabaseList(new SqlConnectionStringBuilder { DataSource = serverName, UserID = userID, Password = password });
        }

        private static List<string> GetDatabaseList(SqlConnectionStringBuilder builder)
        {
            var result = new List<string>();
            builder.InitialCatalog = "master";
            using (var conn = new SqlConnection(builder.ConnectionString))
            using (var cmd = new SqlCommand("SELECT name FROM sys.databases ORDER BY name", conn))
            {
                conn.Open();
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read()) result.Add(reader.GetString(0));
                }
            }
            return result;
        }
    }
}
