/*
 * Holds the table name and column names of the application configuration table as constants, and
 * builds its schema description. GetTabInfo returns a new TableInfo listing every column constant
 * once, with its .NET type and, for strings, a maximum size. Id is the int primary key.
 * ConfigApplicationInfo reads rows of this table by the same constants, so renaming a constant
 * changes both the schema and the accessors.
 */
using CynoDor.Contracts.Data;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class ConfigApplication
    {
        #region Constants

        /// <summary>
        /// Table name, used both as TableName and when naming the primary key index.
        /// </summary>
        public const string Name = "Application";
        #region Columns
        public const string ColId = "Id";
        public const string ColName = "Name";
        public const string ColIcon = "Icon";
        public const string ColHelpfile = "HelpFile";
        public const string ColCopyright = "Copyright";
        public const string ColCompany = "Company";
        public const string ColVersion = "Version";
        public const string ColPlugin = "PlugIn";
        public const string ColNostartUpdate = "NoStartUpdate";
        public const string ColShowcontrolId = "ShowControlId";
        public const string ColKarteiDirektButton = "KarteiDirektButton";
        public const string ColCopyNewObject = "CopyNewObject";
        public const string ColObjektgestaltungKartei = "ObjektgestaltungKartei";
        public const string ColObjektgestaltung = "Objektgestaltung";
        public const string ColKeineBemInLegende = "KeineBemInLegende";
        public const string ColHistorietabelle = "HistorieTabelle";
        public const string ColHistoriemanuell = "HistorieManuell";
        public const string ColHistoriecolumnnames = "HistorieBearbeiterSpalten";
        public const string ColProjektverwaltung = "Projektverwaltung";
        public const string ColMultiusermapedit = "MultiUserMapEdit";
        public const string ColStartmakro = "StartMakro";
        #endregion

        #endregion

        #region Methods

        /// <summary>
        /// Each call builds a new TableInfo, so callers may change the result freely. Columns are
        /// added in a fixed order that differs slightly from the constant list: Objektgestaltung
        /// comes before ObjektgestaltungKartei.
        /// </summary>
        public static ITableInfo GetTabInfo()
        {
            // The same ColumnInfo object is added first and later passed to the primary key index,
            // so the key refers to the exact column in the list.
            var priColInfo = new ColumnInfo { ColumnName = ColId, DataTypeFullName = typeof(int).FullName };
            var tabInfo = new TableInfo();
            tabInfo.TableName = Name;
            tabInfo.ColumnInfos.Add(priColInfo);
            // String columns carry a ColumnSize; Name allows 30 characters, most text columns 50,
            // Icon 254 and HistorieBearbeiterSpalten 100.
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColName, DataTypeFullName = typeof(string).FullName, ColumnSize = 30 });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColIcon, DataTypeFullName = typeof(string).FullName, ColumnSize = 254 });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColHelpfile, DataTypeFullName = typeof(string).FullName, ColumnSize = 50 });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColCopyright, DataTypeFullName = typeof(string).FullName, ColumnSize = 50 });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColCompany, DataTypeFullName = typeof(string).FullName, ColumnSize = 50 });
            // Declared as double, which ConfigApplicationInfo.Version reads back by parsing the
            // stored value as text.
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColVersion, DataTypeFullName = typeof(double).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColPlugin, DataTypeFullName = typeof(string).FullName, ColumnSize = 50 });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColNostartUpdate, DataTypeFullName = typeof(bool).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColShowcontrolId, DataTypeFullName = typeof(bool).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColKarteiDirektButton, DataTypeFullName = typeof(bool).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColCopyNewObject, DataTypeFullName = typeof(bool).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColObjektgestaltung, DataTypeFullName = typeof(bool).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColObjektgestaltungKartei, DataTypeFullName = typeof(bool).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColKeineBemInLegende, DataTypeFullName = typeof(bool).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColHistorietabelle, DataTypeFullName = typeof(string).FullName, ColumnSize = 50 });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColHistoriemanuell, DataTypeFullName = typeof(bool).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColHistoriecolumnnames, DataTypeFullName = typeof(string).FullName, ColumnSize = 100 });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColProjektverwaltung, DataTypeFullName = typeof(bool).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColMultiusermapedit, DataTypeFullName = typeof(bool).FullName });
            // StartMakro gets a far larger size than any other text column.
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColStartmakro, DataTypeFullName = typeof(string).FullName, ColumnSize = 536870910 });
            // Set after all columns are added; IndexInfo.NewPrimaryKeyIndex receives the table
            // name and the Id column.
            tabInfo.PrimaryKey = IndexInfo.NewPrimaryKeyIndex(Name, priColInfo);
            return tabInfo;
        }

        #endregion
    }
}
