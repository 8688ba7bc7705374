using System;
using System.Collections.Generic;
using System.Linq;
using CynoDor.Extensions;
using CynoDor.Contracts.Gis;
using CynoDor.Contracts.Data;
using CynoDor.Shared.Error;
using CynoDor.Shared.Logging;
using CynoDor.Data.SqlServer;
using CynoDor.Gis.SQLServer;
using CynoDor.Data.Oracle;
using CynoDor.Gis.Oracle;
using CynoDor.Data.PostgreSQL;
using CynoDor.Gis.PostGis;



namespace CynoDor.Gis
{
    /// <summary>
    /// Class TableManager
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class TableManager
    {
        #region Fields

        /// <summary>
        /// Maps each temporary table to the table it stands in for. The value may be empty, and it
        /// may itself be another temporary table.
        /// </summary>
        private readonly Dictionary<string, string> _tempTableNames;
        /// <summary>
        /// Reverse map from base table to its current temporary table. Add and Remove keep it in
        /// step with _tempTableNames.
        /// </summary>
        private readonly Dictionary<string, string> _baseTableNames;
        private readonly Dictionary<string, TableInfo> _baseTables;
        /// <summary>
        /// Shared connections keyed by GisId. Key 1 is read as the desktop data source.
        /// </summary>
        private readonly Dictionary<int, IGisData> _dataGisList;
        private readonly Dictionary<int, IDbSettings> _dbSettingsList;
        #endregion

        #region Construction



        /// <summary>
        /// Initializes a new instance of the <see cref="TableManager"/> class.
        /// </summary>
        public TableManager()
        {
            // All table-name maps ignore case under the current culture, so names that differ only
            // in case refer to the same table.
            _tempTableNames = new Dictionary<string, string>(StringComparer.CurrentCultureIgnoreCase);
            _baseTableNames = new Dictionary<string, string>(StringComparer.CurrentCultureIgnoreCase);
            _baseTables = new Dictionary<string, TableInfo>(StringComparer.CurrentCultureIgnoreCase);
            _dataGisList = new Dictionary<int, IGisData>();
            _dbSettingsList = new Dictionary<int, IDbSettings>();
        }
        #endregion

        #region Public methodes

        /// <summary>
        /// Adds the specified temporary table name.
        /// </summary>
        /// <param name="tempTableName">Name of the temporary table.</param>
        /// <param name="baseTableName">Name of the base table.</param>
        protected internal void Add(string tempTableName, string baseTableName)
        {
            // Nothing is recorded for an empty temporary name or for a name that maps to itself. A
            // self-mapping would make the recursive base-name lookup call itself without end.
            if (tempTableName.IsEmpty() || tempTableName.IsEqual(baseTableName, true)) return;

            // Re-adding a temporary name first drops its old forward entry and the reverse entry
            // for the new base name, so the pairs written below replace the old ones instead of
            // being skipped as duplicates.
            if (_tempTableNames.ContainsKey(tempTableName))
            {
                if (baseTableName.IsNotEmpty()) _baseTableNames.Remove(baseTableName);
                if (tempTableName.IsNotEmpty()) _tempTableNames.Remove(tempTableName);
            }

            // Any base table that currently points at this temporary name loses that link. This
            // keeps each temporary name the target of at most one base entry in the reverse map.
            if (_baseTableNames.ContainsValue(tempTableName))
            {
                _baseTableNames.RemoveByValue(tempTableName);
            }
            if (!_tempTableNames.ContainsKey(tempTableName)) _tempTableNames.Add(tempTableName, baseTableName);
            // The reverse map is filled only for a non-empty base name. An existing reverse entry
            // for that base name is kept as it is, so the first temporary name stays linked to
            // that base.
            if (baseTableName.IsNotEmpty() && !_baseTableNames.ContainsKey(baseTableName)) _baseTableNames.Add(baseTableName, tempTableName);

        }

        /// <summary>
        /// Removes the specified temporary table name.
        /// </summary>
        /// <param name="tempTableName">Name of the temporary table.</param>
        protected internal void Remove(string tempTableName)
        {
            if (tempTableName.IsEmpty()) return;
            if (_tempTableNames.ContainsKey(tempTableName))
            {
                string baseTableName = GetBaseTableName(tempTableName);
                if (baseTableName.IsNotEmpty()) _baseTableNames.Remove(baseTableName);
                if (tempTableName.IsNotEmpty()) _tempTableNames.Remove(tempTableName);
            }
            // The registration for the temporary name is dropped even when no mapping existed for
            // it.
            _baseTables.Remove(tempTableName);
        }

        /// <summary>
        /// Gets the name of the base table.
        /// </summary>
        /// <param name="tempTableName">Name of the temporary table.</param>
        /// <param name="recursive">if set to <c>true</c> [recursive].</param>
        /// <returns>System.String.</returns>
        protected internal string GetBaseTableName(string tempTableName, bool recursive = false)
        {
            // A name with no recorded base is its own base. With recursive set, lookups walk a
            // chain such as T2 -> T1 -> BASE until a name has no entry, and return BASE.
            string baseTableName = _tempTableNames.GetValue(tempTableName);
            return (baseTableName.IsEmpty())
                ? tempTableName
                : ((recursive) ? GetBaseTableName(baseTableName, recursive) : baseTableName);
        }

        /// <summary>
        /// Determines whether the specified base table name is registered as basetable.
        /// </summary>
        /// <param name="tableName">Name of the table.</param>
        /// <returns><c>true</c> if the table is registered as a base table; otherwise, <c>false</c>.</returns>
        protected internal bool IsBaseTable(string tableName)
        {
            return _baseTables.ContainsKey(tableName);
        }

        /// <summary>
        /// Gets the base table.
        /// </summary>
        /// <param name="tableName">Name of the temporary table.</param>
        /// <param name="recursive">if set to <c>true</c> [recursive].</param>
        /// <returns>IGisData.ITable.</returns>
        public IGisData.ITable GetBaseTable(string tableName, bool recursive = false)
        {
            var baseTableName = GetBaseTableName(tableName, recursive);
            try
            {
                // The indexer throws KeyNotFoundException for an unregistered name, and that
                // exception is turned into a WarningException that reports the table as
                // unregistered.
                var baseTableDefinition = _baseTables[baseTableName];
                var dataGis = GetBaseTableGis(baseTableName, recursive);
                // The table is opened by BaseName here, as in GetBaseTableInternal, which is
                // Name when no separate base name was set.
                return dataGis.Table(baseTableDefinition.BaseName, baseTableDefinition.Schema);
            }
            catch (KeyNotFoundException)
            {
                throw new WarningException(
                    string.Format("Die Tabelle [{0}] ist nicht registriert.{1}Eventuell existiert diese nicht. (TableManager)", baseTableName, Environment.NewLine));
            }
        }

        /// <summary>
        /// Gets the base table internal.
        /// </summary>
        /// <param name="tableName">Name of the table.</param>
        /// <returns>IGisData.ITable.</returns>
        protected internal IGisData.ITable GetBaseTableInternal(string tableName)
        {
            // The chain is always followed to its end here, and the table is opened under
            // BaseName. No registration check is made before DataGis is used.
            var baseTableName = GetBaseTableName(tableName, true);
            var baseTableDefinition = _baseTables.GetValue(baseTableName);
            return baseTableDefinition.DataGis.Table(baseTableDefinition.BaseName, baseTableDefinition.Schema);
        }

        /// <summary>
        /// Gets the temporary table.
        /// </summary>
        /// <param name="tempTableName">Name of the temporary table.</param>
        /// <returns>IGisData.ITable.</returns>
        protected internal IGisData.ITable GetTempTable(string tempTableName)
        {
            return GetTempTableGis(tempTableName).Table(tempTableName);
        }

        /// <summary>
        /// Gets the name of the temp table.
        /// </summary>
        protected internal Dictionary<string, string> GetTempTableNames()
        {
            // The live dictionary is returned, so changes made by callers bypass the pairing kept
            // by Add and Remove.
            return _tempTableNames;
        }

        /// <summary>
        /// Determines whether the specified collection contains the temp table name/>.
        /// </summary>
        /// <param name="tempTableName">Name of the temp table.</param>
        /// <returns><c>true</c> if the specified collection contains the temp table; otherwise, <c>false</c>.</returns>
        protected internal bool ContainsTempTable(string tempTableName)
        {
            return _tempTableNames.ContainsKey(tempTableName);
        }

        /// <summary>
        /// Adds the base table.
        /// </summary>
        /// <param name="baseTableInfo">The base table information.</param>
        public void AddBaseTable(TableInfo baseTableInfo)
        {
            if (baseTableInfo == null || baseTableInfo.Name.IsEmpty()) return;

            // A connection is assigned so that every registered table has one. Desktop tables
            // share the connection under id 1, and database tables share one connection per
            // settings AutoId.
            if (baseTableInfo.DataGis.IsNull())
            {
                if (baseTableInfo.TableType == IGis.TableType.MinimalDesktop)
                    baseTableInfo.DataGis = GetMiGis();
                else
                    baseTableInfo.DataGis = GetGis(baseTableInfo.DbSettings);
            }
            else
            {
                // A connection passed in is replaced by the one already held for its GisId, if
                // there is one, so tables on the same connection share a single instance.
                baseTableInfo.DataGis = AddGis(baseTableInfo.DataGis);
            }

            // Registering under an existing name replaces the earlier TableInfo, because the
            // dictionary ignores case.
            _baseTables.SetValue(baseTableInfo.Name, baseTableInfo);
        }

        /// <summary>
        /// Gets the table schema.
        /// </summary>
        /// <param name="basetableName">Name of the base table.</param>
        /// <returns>System.String.</returns>
        protected internal string GetTableSchema(string basetableName)
        {
            var baseTableInfo = _baseTables.GetValue(basetableName);
            // An unregistered name yields an empty schema instead of null.
            if (!baseTableInfo.IsNotNull()) return "";
            return baseTableInfo.Schema;
        }

        /// <summary>
        /// Gets the base table gis.
        /// </summary>
        /// <param name="tableName">Name of the temporary table.</param>
        /// <param name="recursive">if set to <c>true</c> [recursive].</param>
        /// <returns>IGisData.</returns>
        protected internal IGisData GetBaseTableGis(string tableName, bool recursive = false)
        {
            var baseTableName = (recursive) ? GetBaseTableName(tableName, true) : tableName;
            var baseTableInfo = _baseTables.GetValue(baseTableName);
            // Without recursive, the given name is looked up as is. A temporary name that is not
            // itself registered therefore falls back to the desktop connection.
            return (!baseTableInfo.IsNotNull()) ? GetMiGis() : baseTableInfo.DataGis;
        }

        /// <summary>
        /// Gets the temp table gis.
        /// </summary>
        /// <param name="tempTableName">Name of the temporary table.</param>
        /// <returns>IGisData.</returns>
        protected internal IGisData GetTempTableGis(string tempTableName)
        {
            var baseTableName = (IsBaseTable(tempTableName))
                                    ? tempTableName
                                    : GetBaseTableName(tempTableName);
            // If the direct lookup is not a registered base table, the code goes one step further
            // down the chain. Deeper chains fall back to the default desktop connection.
            if (!_baseTables.ContainsKey(baseTableName)) baseTableName = GetBaseTableName(baseTableName);
            var baseTableInfo = _baseTables.GetValue(baseTableName);
            // Unregistered tables are served by the desktop connection under id 1, the same one
            // GetMiGis returns.
            return (!baseTableInfo.IsNotNull()) ? GetMiGis() : baseTableInfo.DataGis;
        }

        /// <summary>
        /// Adds the gis.
        /// </summary>
        /// <param name="dataGis">The data gis.</param>
        /// <returns>IGisData.</returns>
        protected internal IGisData AddGis(IGisData dataGis)
        {
            // The first connection registered for a GisId wins, and later instances with the same
            // id are handed back that one.
            if (_dataGisList.ContainsKey(dataGis.GisId)) return _dataGisList[dataGis.GisId];
            _dataGisList.Add(dataGis.GisId, dataGis);
            return dataGis;
        }

        #endregion

        #region privat methodes

        /// <summary>
        /// Gets the gis.
        /// </summary>
        /// <param name="dbSettings">The database settings.</param>
        /// <returns>IGisData.</returns>
        private IGisData GetGis(IDbSettings dbSettings)
        {
            // Connections for database settings are cached by the settings' AutoId, so each
            // database gets only one connection per session.
            var dataGis = GetGis(dbSettings.AutoId);
            if (dataGis.IsNotNull()) return dataGis;

            // Only SQL Server, Oracle and PostgreSQL settings produce a connection. Any other
            // settings type leaves dataGis null, but its settings are still recorded.
            if ((dbSettings) is CynoDor.Data.SqlServer.SqlSettings)
                dataGis = AddGis(new CynoDor.Gis.SQLServer.Data(((CynoDor.Data.SqlServer.SqlSettings)dbSettings), Globals.SessionId));
            else if ((dbSettings) is CynoDor.Data.Oracle.OraSettings)
                dataGis = AddGis(new CynoDor.Gis.Oracle.Data(((CynoDor.Data.Oracle.OraSettings)dbSettings), Globals.SessionId));
            else if ((dbSettings) is CynoDor.Data.PostgreSQL.PgSettings)
                dataGis = AddGis(new CynoDor.Gis.PostGis.Data(((CynoDor.Data.PostgreSQL.PgSettings)dbSettings), Globals.SessionId));

            // Settings are kept by AutoId, and the first instance for an id is kept.
            AddDbSettings(dbSettings);
            return dataGis;
        }

        /// <summary>
        /// Gets the gis.
        /// </summary>
        /// <param name="gisId">The gis id.</param>
        /// <returns>IGisData.</returns>
        protected internal IGisData GetGis(int gisId)
        {
            return _dataGisList.GetValue(gisId);
        }

        /// <summary>
        /// Gets the mi gis.
        /// </summary>
        /// <returns>CynoDor.Contracts.Gis.IGisData.</returns>
        protected internal IGisData GetMiGis()
        {
            // Id 1 is the slot of the desktop data source. It returns null unless a connection
            // with GisId 1 was added through AddGis.
            return GetGis(1);
        }

        /// <summary>
        /// Gets the gis.
        /// </summary>
        /// <param name="params">The parameters.</param>
        /// <returns>IGisData.</returns>
        protected internal IGisData GetGis(IGisData.ITable.TableParams @params)
        {
            IGisData dataGis = null;
            // A positive DbmsId is tried first, and the connection settings are used only when no
            // connection is cached under that id. The result may still be null.
            if (@params.DbmsId > 0) dataGis = GetGis(@params.DbmsId);

            if (dataGis.IsNull() && @params.DbmsConnSettings.IsNotNull()) dataGis = GetGis(@params.DbmsConnSettings);

            return dataGis;
        }

        /// <summary>
        /// Gets the list of gis data.
        /// </summary>
        /// <returns>IEnumerable&lt;IGisData&gt;.</returns>
        protected internal IEnumerable<IGisData> GetGisList()
        {
            return _dataGisList.Select(dgl => dgl.Value);
        }

        /// <summary>
        /// Adds the database settings.
        /// </summary>
        /// <param name="dbSettings">The database settings.</param>
        /// <returns>IDbSettings.</returns>
        private IDbSettings AddDbSettings(IDbSettings dbSettings)
        {
            if (!_dbSettingsList.ContainsKey(dbSettings.AutoId)) _dbSettingsList.Add(dbSettings.AutoId, dbSettings);
            return dbSettings;
        }

        /// <summary>
        /// Gets the database settings.
        /// </summary>
        /// <param name="dbSettingsId">The database settings id.</param>
        /// <returns>IDbSettings.</returns>
        protected internal IDbSettings GetDbSettings(int dbSettingsId)
        {
            return _dbSettingsList.GetValue(dbSettingsId);
        }

        #endregion

        /// <summary>
        /// Class TableInfo
        /// </summary>
        public class TableInfo
        {
            #region Fields

            private string _Name;
            private string _baseName;
            private string _Schema;
            private IDbSettings _DbSettings;
            private IGis.TableType _tableType;
            private IGisData _DataGis;

            #endregion

            #region Public properties

            /// <summary>
            /// the real name of an input table (may be a temporary table)
            /// </summary>
            public string Name
            {
                get { return _Name; }
                set { _Name = value; }
            }

            /// <summary>
            /// the basetable name of the input table
            /// </summary>
            public string BaseName
            {
                // Falls back to Name when no separate base name is set.
                get { return (_baseName.IsNotEmpty()) ? (_baseName) : Name; }
                set { _baseName = value; }
            }

            /// <summary>
            /// the schema name
            /// </summary>
            public string Schema
            {
                get { return _Schema; }
                set { _Schema = value; }
            }

            /// <summary>
            /// the settings of the database
            /// </summary>
            public IDbSettings DbSettings
            {
                get { return _DbSettings; }
                set { _DbSettings = value; }
            }

            /// <summary>
            /// the tabletype of this table
            /// </summary>
            public IGis.TableType TableType
            {
                get
                {
                    // Once a connection is assigned, the table type comes from that connection and
                    // the stored value is ignored.
                    if (DataGis.IsNotNull()) return DataGis.GetTableType();
                    return _tableType;
                }
                set { _tableType = value; }
            }

            /// <summary>
            /// the data gis which has set up the table
            /// </summary>
            public IGisData DataGis
            {
                get { return _DataGis; }
                set { _DataGis = value; }
            }

            #endregion

            #region Public methodes

            /// <summary>
            /// Returns a System.String that represents the current object.
            /// </summary>
            /// <returns>A System.String that represents the current object.</returns>
            /// <overloads>Returns a string that represents the current object.</overloads>
            public override string ToString()
            {
                // Shows the table type and the schema, for example "… dbo". The name is not
                // included.
                return String.Format("{0} {1}", (TableType).ToString(), Schema);
            }

            #endregion

        }

    }


}
