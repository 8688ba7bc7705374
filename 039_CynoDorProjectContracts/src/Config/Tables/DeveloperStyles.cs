/*
 * Holds a style table as a DataTable and exposes its rows as DeveloperStyle objects grouped by
 * group display name. Load builds a temporary table from the named GIS table, wraps its DataTable
 * and runs Validate. Validate rejects old or empty tables and changes the source table's columns
 * and StyleIDs through commands. Any failure during loading ends in a debug message and a null
 * result. Update and Merge copy another table's values onto this one, row by row, and record
 * whether a ribbon-related column changed. GetTabInfo describes the expected schema with a
 * variable number of Wert column pairs.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using CynoDor.Contracts.Data;
using CynoDor.Contracts.Gis;
using CynoDor.Extensions;
using CynoDor.Shared;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class DeveloperStyles
    {
        /// <summary>
        /// Cache behind Styles. It is filled on first read and never reset by any method here.
        /// </summary>
        IOrderedEnumerable<IGrouping<string, DeveloperStyle>> _styles = null;
        
        public const string ColObjekttyp = "Objekttyp";
        public const string ColZielebene = "Zielebene";
        public const string ColSymbolUnit = "SymbolUnit";
        public const string ColZellAnker = "ZellAnker";
        public const string ColBreite = "Breite";
        public const string ColHoehe = "Hoehe";
        public const string ColShowUpdateDialog = "ShowUpdateDialog";
        public const string ColIcon = "Icon";
        public const string ColIconName = "IconName";
        public const string ColIconStatus = "IconStatus";
        public const string ColStyleId = "StyleID";
        public const string ColSpGeometry = "SP_GEOMETRY";
        public const string ColMiStyle = "MI_STYLE";
        public const string ColName = "Name";
        public const string ColNameSpalte = "NameSpalte";
        public const string ColNameKey = "NameKey";
        public const string ColNameKeySpalte = "NameKeySpalte";
        public const string ColGruppe = "Gruppe";
        public const string ColGruppeSpalte = "GruppeSpalte";
        public const string ColGruppeKey = "GruppeKey";
        public const string ColGruppeKeySpalte = "GruppeKeySpalte";
        public const string ColZellpfad = "Zellpfad";
        public const string ColZellpfadSpalte = "ZellpfadSpalte";
        public const string ColZellname = "Zellname";
        public const string ColZellnameSpalte = "ZellnameSpalte";
        public const string ColWertX = "Wert{0}";
        public const string ColWertXSpalte = "Wert{0}Spalte";
        public const string ConstWert = "Wert";
        public const string ConstSpalte = "Spalte";
        /// <summary>
        /// Default number of Wert/WertSpalte column pairs that GetTabInfo adds.
        /// </summary>
        public const int MinWertColCount = 2; // Anzahl Wertspalten 

        public DeveloperStyles()
        {
            CheckDataTable();
        }

        /// <summary>
        /// Sorts the default view by StyleID. This does not change the order of DataTable.Rows,
        /// which Update and GetDeveloperStyles walk.
        /// </summary>
        public DeveloperStyles(DataTable dt)
        {
            DataTable = dt;
            DataTable.DefaultView.Sort = ColStyleId;
        }

        public DataTable DataTable { get; set; }
        public string Name { get; set; }

        /// <summary>
        /// The grouping is built once, from the rows present at first read. Rows that Update
        /// appends later are not in the cached list.
        /// </summary>
        public IOrderedEnumerable<IGrouping<string, DeveloperStyle>> Styles
        {
            get
            {
                if (_styles != null)
                {
                    return _styles;
                }
                _styles = GetDeveloperStyles();
                return _styles;
            }
        }

        /// <summary>
        /// Set by Update when any icon, name or group column receives a different value. It is
        /// reset at the start of each Update.
        /// </summary>
        public bool HasRibbonChanges { get; set; }

        public bool IsValid { get; set; }

        private IGisData GisData { get; set; }

        /// <summary>
        /// Matches rows by position, not by StyleID. Row i of dt overwrites row i of DataTable,
        /// extra rows of dt are appended, and extra rows of DataTable stay as they are. For
        /// example, 3 current rows and 5 incoming rows give 3 merged rows and 2 added rows.
        /// </summary>
        public void Update(DataTable dt)
        {
            HasRibbonChanges = false;
            for (var index = 0; index < dt.Rows.Count; index++)
            {
                DataRow newRow = dt.Rows[index];
                if (index < DataTable.Rows.Count)
                {
                    DataRow oldRow = DataTable.Rows[index];
                    MergeDataRow(oldRow, newRow);
                }
                else
                {
                    DataRow oldRow = DataTable.NewRow();
                    MergeDataRow(oldRow, newRow);
                    DataTable.Rows.Add(oldRow);
                }
            }
        }

        /// <summary>
        /// Copies each column whose text differs from the old value. The comparison uses ToString,
        /// so DBNull and an empty string count as equal and nothing is copied. Every column of the
        /// new row's table must also exist in this DataTable, because the name indexer throws
        /// otherwise.
        /// </summary>
        private void MergeDataRow(DataRow oldRow, DataRow newRew)
        {
            foreach (DataColumn column in newRew.Table.Columns)
            {
                if (oldRow[column.ColumnName].ToString() == newRew[column].ToString())
                {
                    continue;
                }
                switch (column.ColumnName)
                {
                    // Changes to these columns raise HasRibbonChanges. Other columns are copied
                    // without setting the flag.
                    case ColIcon:
                    case ColIconName:
                    case ColIconStatus:
                    case ColName:
                    case ColNameKey:
                    case ColGruppe:
                    case ColGruppeKey:
                        HasRibbonChanges = true;
                        break;
                }
                oldRow[column.ColumnName] = newRew[column];
            }
        }

        public void Merge(DeveloperStyles developerStyles)
        {
            Update(developerStyles.DataTable);
        }

        /// <summary>
        /// With no DataTable, an empty grouping is returned. Otherwise each row is wrapped in a
        /// DeveloperStyle and grouped by GroupDisplayName with surrounding spaces trimmed, and the
        /// groups are sorted by that key. So "A " and "A" land in the same group.
        /// </summary>
        IOrderedEnumerable<IGrouping<string, DeveloperStyle>> GetDeveloperStyles()
        {
            var list = new List<DeveloperStyle>();
            if (DataTable == null)
            {
                return from s in list group s by s.GroupDisplayName into gruppen orderby gruppen.Key select gruppen;
            }
            list.AddRange(from DataRow dataTableRow in DataTable.Rows select new DeveloperStyle { DataRow = dataTableRow });
            return from s in list group s by s.GroupDisplayName.Trim() into gruppen orderby gruppen.Key select gruppen;
        }

        /// <summary>
        /// Lists the columns in a fixed order, with StyleID as an auto-value primary key. The loop
        /// then appends Wert and WertSpalte pairs: wertColCount 2 gives Wert1, Wert1Spalte, Wert2
        /// and Wert2Spalte, while zero or a negative count adds none.
        /// </summary>
        public static ITableInfo GetTabInfo(string tableName, int wertColCount = MinWertColCount)
        {
            ColumnInfo idInfo = new ColumnInfo { ColumnName = ColStyleId, Position = 8, DataTypeFullName = typeof(int).FullName, AutoValue = true };
            var tabInfo = new TableInfo
            {
                TableName = tableName,
                ColumnInfos = new List<IColumnInfo>
                {
                    new ColumnInfo { ColumnName = ColObjekttyp, DataTypeFullName = typeof(int).FullName, AllowNull = true },
                    new ColumnInfo { ColumnName = ColZielebene, DataTypeFullName = typeof(string).FullName, ColumnSize = 50, AllowNull = true },
                    new ColumnInfo { ColumnName = ColSymbolUnit, DataTypeFullName = typeof(int).FullName, AllowNull = true },
                    new ColumnInfo { ColumnName = ColZellAnker, DataTypeFullName = typeof(int).FullName, AllowNull = true },
                    new ColumnInfo { ColumnName = ColBreite, DataTypeFullName = typeof(double).FullName, AllowNull = true },
                    new ColumnInfo { ColumnName = ColHoehe, DataTypeFullName = typeof(double).FullName, AllowNull = true },
                    new ColumnInfo { ColumnName = ColShowUpdateDialog, DataTypeFullName = typeof(bool).FullName, AllowNull = true },
                    new ColumnInfo { ColumnName = ColIcon, DataTypeFullName = typeof(int).FullName, AllowNull = true },
                    new ColumnInfo { ColumnName = ColIconName, DataTypeFullName = typeof(string).FullName, ColumnSize = 254, AllowNull = true },
                    new ColumnInfo { ColumnName = ColIconStatus, DataTypeFullName = typeof(bool).FullName, AllowNull = true },
                    idInfo,
                    new ColumnInfo { ColumnName = ColSpGeometry, DataTypeFullName = "geometry", AllowNull = true },
                    new ColumnInfo { ColumnName = ColMiStyle, DataTypeFullName = typeof(string).FullName, ColumnSize = 254, AllowNull = true },
                    new ColumnInfo { ColumnName = ColName, DataTypeFullName = typeof(string).FullName, ColumnSize = 100, AllowNull = true },
                    new ColumnInfo { ColumnName = ColNameSpalte, DataTypeFullName = typeof(string).FullName, ColumnSize = 32, AllowNull = true },
                    new ColumnInfo { ColumnName = ColNameKey, DataTypeFullName = typeof(string).FullName, ColumnSize = 100, AllowNull = true },
                    new ColumnInfo { ColumnName = ColNameKeySpalte, DataTypeFullName = typeof(string).FullName, ColumnSize = 32, AllowNull = true },
                    new ColumnInfo { ColumnName = ColGruppe, DataTypeFullName = typeof(string).FullName, ColumnSize = 100, AllowNull = true },
                    new ColumnInfo { ColumnName = ColGruppeSpalte, DataTypeFullName = typeof(string).FullName, ColumnSize = 32, AllowNull = true },
                    new ColumnInfo { ColumnName = ColGruppeKey, DataTypeFullName = typeof(string).FullName, ColumnSize = 100, AllowNull = true },
                    new ColumnInfo { ColumnName = ColGruppeKeySpalte, DataTypeFullName = typeof(string).FullName, ColumnSize = 32, AllowNull = true },
                    new ColumnInfo { ColumnName = ColZellpfad, DataTypeFullName = typeof(string).FullName, ColumnSize = 254, AllowNull = true },
                    new ColumnInfo { ColumnName = ColZellpfadSpalte, DataTypeFullName = typeof(string).FullName, ColumnSize = 32, AllowNull = true },
                    new ColumnInfo { ColumnName = ColZellname, DataTypeFullName = typeof(string).FullName, ColumnSize = 50, AllowNull = true },
                    new ColumnInfo { ColumnName = ColZellnameSpalte, DataTypeFullName = typeof(string).FullName, ColumnSize = 32, AllowNull = true }
                }
            };
            for (var i = 1; i <= wertColCount; i++)
            {
                tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = string.Format(ColWertX, i), DataTypeFullName = typeof(string).FullName, ColumnSize = 254, AllowNull = true });
                tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = string.Format(ColWertXSpalte, i), DataTypeFullName = typeof(string).FullName, ColumnSize = 32, AllowNull = true });
            }
            tabInfo.PrimaryKey = IndexInfo.NewPrimaryKeyIndex(tableName, idInfo);
            return tabInfo;
        }

        void CheckDataTable()
        {
        }

        /// <summary>
        /// Returns null when the named table is not open, or when building the temporary table or
        /// validating throws. In that case the exception text goes to the debug output.
        /// </summary>
        public static DeveloperStyles Load(string name, IGisData gisData)
        {
            if (!gisData.Table(name).Open)
            {
                return null;
            }
            try
            {
                // The data comes from a temporary table named tmpStyles. The finally block closes
                // that name on success and on failure alike.
                var table = gisData.CreateTempTableFromTable(name, "tmpStyles", name);
                var ds = new DeveloperStyles(table.GetDataTable())
                {
                    Name = name,
                    GisData = gisData
                };
                ds.Validate();
                return ds;
            }
            catch (Exception e)
            {
                Globals.Info.Debug.Write(e.ToString(), null);
            }
            finally
            {
                gisData.Table("tmpStyles").Close();
            }
            return null;
        }

        /// <summary>
        /// Needs Name and GisData, which Load sets before calling it. It throws for a table without
        /// StyleID or without rows. Missing IconName or IconStatus columns are added to the source
        /// table, which is then reopened from its file path. IsValid becomes true only when nothing
        /// threw.
        /// </summary>
        void Validate()
        {
            IsValid = false;
            bool loadAgain = false;

            if (DataTable.Columns[ColStyleId] == null)
            {
                throw new Exception($"Die Styletabelle {Name.Highlight()} ist zu alt. Es wird eine aktuelle Styletabelle benötigt.");
            }
            if (DataTable.Rows.Count == 0)
            {
                throw new Exception($"Die Styletabelle {Name.Highlight()} ist leer. Die Objektgestaltung kann nicht initialisiert werden. Bitte wenden Sie sich an Ihren Administrator.");
            }
            if (DataTable.Columns[ColIconName] == null)
            {
                // The Order list puts IconName right after Icon. The IconStatus command below
                // repeats the list with IconStatus appended, so both commands keep the same
                // leading order.
                GisData.Table(Name).Execute($"Alter Table {Name} (add IconName Char(254) Order Objekttyp,Zielebene,SymbolUnit,ZellAnker,Breite,Hoehe,ShowUpdateDialog,Icon,IconName) Interactive", true);
                loadAgain = true;
            }
            if (DataTable.Columns[ColIconStatus] == null)
            {
                GisData.Table(Name).Execute($"Alter Table {Name} (add IconStatus Logical Order Objekttyp,Zielebene,SymbolUnit,ZellAnker,Breite,Hoehe,ShowUpdateDialog,Icon,IconName,IconStatus) Interactive", true);
                loadAgain = true;
            }
            // A StyleID of 0 is taken as rows without an assigned id; those rows get their rowid
            // as StyleID.
            DataTable.DefaultView.RowFilter = $"{ColStyleId} = 0";
            // The in-memory rows are checked first, so the update command is sent only when at
            // least one row has StyleID 0.
            if (DataTable.DefaultView.Count > 0)
            {
                GisData.Table(Name).Execute($"Update {Name} SET {ColStyleId} = rowid Where {ColStyleId} = 0", true);
            }
            DataTable.DefaultView.RowFilter = "";
            if (loadAgain)
            {
                string path = GisData.Table(Name).FilePath;
                GisData.Table(Name).Close();
                GisData.Table(Name).OpenTable(path, false, false, true);
            }
            IsValid = true;
        }
    }

    /// <summary>
    /// Wraps one style row. Every property reads or writes the named column of DataRow directly, so
    /// DataRow must be set before any property is used.
    /// </summary>
    public class DeveloperStyle
    {
        public DataRow DataRow { get; set; }

        public int ObjektTyp
        {
            get { return DataRow.GetInt32(DeveloperStyles.ColObjekttyp); }
            set { DataRow[DeveloperStyles.ColObjekttyp] = value; }
        }

        public int StyleId
        {
            get { return DataRow.GetInt32(DeveloperStyles.ColStyleId); }
            set { DataRow[DeveloperStyles.ColStyleId] = value; }
        }

        public string Name
        {
            get { return DataRow.GetString(DeveloperStyles.ColName); }
            set { DataRow[DeveloperStyles.ColName] = value; }
        }

        public string NameKey
        {
            get { return DataRow.GetString(DeveloperStyles.ColNameKey); }
            set { DataRow[DeveloperStyles.ColNameKey] = value; }
        }

        public string Group
        {
            get { return DataRow.GetString(DeveloperStyles.ColGruppe); }
            set { DataRow[DeveloperStyles.ColGruppe] = value; }
        }

        public string GroupKey
        {
            get { return DataRow.GetString(DeveloperStyles.ColGruppeKey); }
            set { DataRow[DeveloperStyles.ColGruppeKey] = value; }
        }

        public int Icon
        {
            get { return DataRow.GetInt32(DeveloperStyles.ColIcon); }
            set { DataRow[DeveloperStyles.ColIcon] = value; }
        }

        public string IconName
        {
            get { return DataRow.GetString(DeveloperStyles.ColIconName); }
            set { DataRow[DeveloperStyles.ColIconName] = value; }
        }

        public bool IconStatus
        {
            get { return DataRow.GetBoolean(DeveloperStyles.ColIconStatus); }
            set { DataRow[DeveloperStyles.ColIconStatus] = value; }
        }

        /// <summary>
        /// Prefers NameKey when it has text. For example, an empty NameKey with Name Wall gives
        /// Wall.
        /// </summary>
        public string DisplayName
        {
            get
            {
                if (string.IsNullOrEmpty(NameKey))
                {
                    return Name;
                }
                return NameKey;
            }
        }

        /// <summary>
        /// Follows the same rule as DisplayName: GroupKey when it has text, else Group.
        /// GetDeveloperStyles groups rows by this value.
        /// </summary>
        public string GroupDisplayName
        {
            get
            {
                if (string.IsNullOrEmpty(GroupKey))
                {
                    return Group;
                }
                return GroupKey;
            }
        }
    }
}
