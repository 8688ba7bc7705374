/*
 * Keeps schema versions in the GSysVersion table, one row per Type value. GetTableInfo describes
 * the table for creation. GetVersion and SetVersion read and write the row selected through the
 * table's DefaultView filter, then reset that filter to empty. Tables without a Type column are
 * handled by using the whole table instead.
 */
using System.Data;
using System.Runtime.InteropServices;
using CynoDor.Contracts.Data;
using CynoDor.Data.ADO;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Data.Tables
{
    [ComVisible(false)]
    public class GSysVersion
    {
        public const string TBL_NAME = "GSysVersion";
        public const string COL_VERSION = "Version";
        public const string COL_TYPE = "Type";

        /// <summary>
        /// The primary key is on Type, so each type keeps one row with its own version.
        /// </summary>
        static public DataTools.TableInfo GetTableInfo()
        {
            DataTools.TableInfo tableinfo = new DataTools.TableInfo();
            tableinfo.TableName = TBL_NAME;
            var tmpColInfo = new DataTools.ColumnInfo { ColumnName = COL_VERSION, DataTypeFullName = typeof(double).FullName};
            DataTools.ColumnInfo versionColumnInfo = tmpColInfo;
            tableinfo.ColumnInfos.Add(versionColumnInfo);
            DataTools.ColumnInfo typeColumnInfo = new DataTools.ColumnInfo()
            {
                ColumnName = COL_TYPE,
                DataTypeFullName = typeof(string).FullName,
                ColumnSize = 50,
                AllowNull = true
            };
            tableinfo.ColumnInfos.Add(typeColumnInfo);
            DataTools.IndexInfo indexInfo = new DataTools.IndexInfo()
            {
                TableName = TBL_NAME,
                IndexName = "PK_GSysVersion",
                PrimaryKey = true
            };
            indexInfo.ColumnInfos.Add(typeColumnInfo);
            tableinfo.PrimaryKey = indexInfo;
            return tableinfo;
        }

        /// <summary>
        /// Returns 0 when the table is missing, has no matching row, or its first match has a null
        /// version. A null or empty type applies no filter, so the first row of the table is read.
        /// </summary>
        static public double GetVersion(IDatabase db, string type)
        {
            double version = 0;
            if (db.TableExists(TBL_NAME, ""))
            {
                var dt = db.GetDataTable(TBL_NAME);
                if (dt.Columns[COL_TYPE] != null)
                {
                    dt.DefaultView.RowFilter = GetRowFilter(type);
                }

                version = GetVersion(dt.DefaultView);

                // RowFilter aufheben
                dt.DefaultView.RowFilter = "";
            }
            return version;
        }

        static private double GetVersion(DataView dvGSysVersion)
        {
            double Version;
            if (dvGSysVersion == null)
            {
                Version = 0;
            }
            else if (dvGSysVersion.Count == 0)
            {
                // erster Datenbankzugriff
                Version = 0;
            }
            else if (dvGSysVersion[0].Row.IsNull(COL_VERSION))
            {
                Version = 0;
            }
            else
            {
                Version = Conversions.ToDouble(dvGSysVersion[0][COL_VERSION]);
            }
            return Version;
        }


        /// <summary>
        /// Expects GetDataTable to return the table. With a null or empty type the filter is empty,
        /// so the first row of the whole table is overwritten whatever its type. Example: with rows
        /// Core=3 and Addon=1, SetVersion(4, "Addon") changes only the Addon row.
        /// </summary>
        static public void SetVersion(double value, string type, IDatabase db)
        {
            var dt = db.GetDataTable(TBL_NAME);
            if (dt.Columns[COL_TYPE] != null)
            {
                dt.DefaultView.RowFilter = GetRowFilter(type);
            }

            // No row has this type: a row without a type (written before the Type column) is taken
            // over, else a new row is added, so the rows of other types keep their versions.
            if (dt.DefaultView.Count == 0)
            {
                // Without a Type column the filter stays empty, so this branch is reached only
                // when the table has no rows, and a new row is added.
                dt.DefaultView.RowFilter = dt.Columns[COL_TYPE] != null ? $"{COL_TYPE} IS NULL" : "";
                if (dt.DefaultView.Count == 0)
                {
                    var row = dt.NewRow();
                    row[COL_VERSION] = value;
                    if (dt.Columns[COL_TYPE] != null)
                        row[COL_TYPE] = type; 
                    dt.Rows.Add(row);
                }
                else
                {
                    // The untyped row is labelled with this type.
                    var viewRow = dt.DefaultView[0];
                    viewRow[COL_VERSION] = value;
                    viewRow[COL_TYPE] = type;
                }
            }
            else
            {
                dt.DefaultView[0][COL_VERSION] = value;
            }

            // rowfilter löschen
            dt.DefaultView.RowFilter = "";

            // Changes are written to the database only here, after the filter is cleared.
            db.UpdateDataTable(dt);
        }

        /// <summary>
        /// The type is passed through Tools.HQ before it is placed in the filter expression.
        /// </summary>
        static private string GetRowFilter(string type)
        {
            return !string.IsNullOrEmpty(type)
                ? $"{COL_TYPE} = {Tools.HQ(ref type)}"
                : "";
        }
    }
}
