/*
 * Collects relation data into one DataSet. Relations whose DATALINK ToolKit metadata is ODBC are
 * read directly with an OdbcDataAdapter, using their stored connection string and query. All other
 * relations, along with ODBC ones whose connection cannot be opened, are exported by the GIS host
 * through GisProvider.GetDataTables. When a login is refused, a LoginForm asks for the password,
 * and the completed connection string is cached per exporter instance so that later tables sharing
 * that stored string reuse it without another prompt. RelationExporter2Excel writes the resulting
 * tables to an xlsx file.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Linq;
using System.Windows.Forms;
using CynoDor.Exporter.Models.Model;
using CynoDor.Exporter.Views;


namespace CynoDor.Exporter.Models
{
    public abstract class RelationExporter
    {
        /// <summary>
        /// Maps a stored connection string to the same string with the entered password appended,
        /// and lives as long as this exporter instance.
        /// </summary>
        private Dictionary<string, string> _connectionStrings;

        private Dictionary<string, string> ConnectionStringsCompleted =>
            _connectionStrings ?? (_connectionStrings = new Dictionary<string, string>());

        public DataSet GetDataSetToExport(IEnumerable<Relation> relationsToExport)
        {
            var tablesToExport = new List<string>();
            var odbcTables = new List<string>();
  
            foreach (var r in relationsToExport)
            {
                // The comparison is case-insensitive through ToUpper, and missing metadata returns
                // "", so such relations take the host export path.
                if ((GisProvider.GetMetaData(r.Name, "\\DATALINK\\ToolKit").ToUpper()) == "ODBC")             
                {
                    odbcTables.Add(r.Name);
                }
                else
                {
                    tablesToExport.Add(r.Name);
                }
            }
           
           var ds = new DataSet();
           foreach (var relName in odbcTables)
            {
                
                var conn = GetConnection(relName);
                if (conn != null)
                {
                    // The second using disposes the ODBC connection once the fill is done.
                    using (var da = new OdbcDataAdapter(GetSelectionString(relName), conn))
                    using (conn)
                    {
                        // The table is created under the relation name first so that Fill puts its
                        // rows into that named table.
                        ds.Tables.Add(relName);
                        da.Fill(ds, relName);
                    }
                }
                else
                {
                    // No usable connection, either because the login was cancelled or failed or
                    // some other error occurred, so the host exports this relation instead.
                    tablesToExport.Add(relName);
                }
 
            }

            foreach (var dataTable in GisProvider.GetDataTables(tablesToExport))
            {
                ds.Tables.Add(dataTable);
            }
           
           return ds;
        }

        

        private OdbcConnection GetConnection(string tableName)
        {
            var stringFromTableInfo = GisProvider.GetMetaData(tableName, "\\DATALINK\\ConnectionString");
            var connection = stringFromTableInfo;
            // A password entered earlier for the same stored string is reused here, which avoids a
            // second prompt.
            if (ConnectionStringsCompleted.ContainsKey(stringFromTableInfo))
            {
                connection = ConnectionStringsCompleted[stringFromTableInfo];
            }
            var conn = new OdbcConnection(connection);
            // Runs exactly once; after a password is added the new connection is opened here
            // before it is returned.
            for (var flag = true; flag; flag = false)
            {
                try
                {
                    conn.Open();
                }
                catch (OdbcException sqlEx)
                {
                    // Only a refused login (SQL state 28000) leads to a password prompt; any other
                    // failure drops to the fallback.
                    if (sqlEx.Errors.Cast<OdbcError>().Any(e => e.SQLState == "28000"))
                    {
                        // Prompts for a password; a cancelled dialog returns an empty string,
                        // which leads to the null return below.
                        connection = CompleteConnectionString(stringFromTableInfo);
                        if (string.IsNullOrEmpty(connection))
                        {
                            return null;
                        }
                        conn = new OdbcConnection(connection);
                        try
                        {
                            conn.Open();
                        }
                        catch (Exception)
                        {
                            // The retried connection failed as well, so it is released before
                            // falling back.
                            conn.Dispose();
                            return null;
                        }
                    }
                    else
                    {
                        return null;
                    }

                }
                catch (Exception)
                {
                    return null;
                }
            }
            // Only a string that the prompt actually completed is cached, and only the first one
            // for each stored string is kept.
            if (stringFromTableInfo !=connection && !ConnectionStringsCompleted.ContainsKey(stringFromTableInfo))
            {
                ConnectionStringsCompleted.Add(stringFromTableInfo, connection);
            }
            return conn;
        }

        private string GetSelectionString(string tableName)
        {
            // Strips the ,"OBJECT" column from the stored query, both with and without a space
            // after the comma.
            return GisProvider.GetMetaData(tableName, "\\DATALINK\\Query").Replace(",\"OBJECT\"", string.Empty).Replace(", \"OBJECT\"", string.Empty);
        }

        private string CompleteConnectionString(string connectionStringRead)
        {
            var loginForm = new LoginForm
            {
                DbName = GetConnectionStringEntry(connectionStringRead, "DATABASE") ,
                Username = GetConnectionStringEntry(connectionStringRead, "UID")
            };
            if (loginForm.ShowDialog() != DialogResult.OK) return string.Empty;
            // Appends the password as "; pwd=..." to the original stored string.
            return connectionStringRead + "; pwd=" + loginForm.Password;
        }

        private string GetConnectionStringEntry(string connectionstring, string key)
        {
            try
            {
                if (connectionstring.Contains(key))
                {
                    // For "DSN=Gis;UID=user1" and key "UID" this returns "user1". Contains is
                    // case-sensitive while StartsWith ignores case, only the text up to the next
                    // '=' is returned, and any exception yields "".
                    return connectionstring.Split(';').Where(c => c.StartsWith(key, StringComparison.CurrentCultureIgnoreCase)).First().ToString().Split('=')[1];

                }
                return "";
            }
            catch
            {
                return "";
            }
        }


    }    

    public class RelationExporter2Excel : RelationExporter
    {
        public void WriteToXlsx(DataSet ds, string filename=null, bool openFile = true)
        {
            // Passes every table in the DataSet to the xlsx exporter in a single call and opens
            // the file only when openFile is true.
            var exporter = new Shared.Tools.Xlsx.XlsxExporter { Filename = filename };
            exporter.Add(ds.Tables.OfType<DataTable>(), true, false);
            if (openFile)
            {
                exporter.OpenFile();
            }
        }
    }

}
