/*
 * Stores numeric version values in a table named by Name inside a DataSet, with one row per type
 * string. GetTabInfo describes the schema for that table. GetVersion reads the first row that
 * matches a type through the table's DefaultView filter. SetVersion writes into a matching row,
 * else into a row without a type, else into a new row. Both methods set DefaultView.RowFilter and
 * clear it before returning, so other users of the view see it unfiltered between calls.
 */
using System;
using System.Data;
using CynoDor.Contracts.Data;
using CynoDor.Extensions;
using CynoDor.Shared;

namespace CynoDor.Project.Contracts.Config.Tables
{
    #region class ConfigVersion

    public class ConfigVersion
    {
        public const string Name = "GSysVersion";
        public const string ColId = "Id";
        public const string ColVersion = "Version";
        public const string ColType = "Type";

        #region class Info

        /// <summary>
        /// Builds the schema: Id is an integer primary key, Version is a double, and Type is a
        /// nullable string of up to 50 characters.
        /// </summary>
        public static TableInfo GetTabInfo()
        {
            ColumnInfo idInfo = new ColumnInfo { ColumnName = ColId, DataTypeFullName = typeof(int).FullName };
            var tabInfo = new TableInfo();
            tabInfo.TableName = Name;
            tabInfo.ColumnInfos.Add(idInfo);
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColVersion, DataTypeFullName = typeof(double).FullName });
            tabInfo.ColumnInfos.Add(new ColumnInfo { ColumnName = ColType, DataTypeFullName = typeof(string).FullName, ColumnSize = 50, AllowNull = true });
            tabInfo.PrimaryKey = IndexInfo.NewPrimaryKeyIndex(Name, idInfo);
            return tabInfo;
        }
        #endregion

        /// <summary>
        /// Returns 0 when the table is missing. If the type is null or empty, or the table has no
        /// Type column, no type filter applies, so the first row of the whole table is read.
        /// </summary>
        public static double GetVersion(DataSet db, string type)
        {
            double version = 0;
            if (db.Tables.Contains(Name) == false)
            {
                return version;
            }
            var dvGSysVersion = db.Tables[Name];
            if (dvGSysVersion.Columns[ColType] != null)
            {
                dvGSysVersion.DefaultView.RowFilter = GetRowFilter(type);
            }
            version = GetVersion(dvGSysVersion.DefaultView);
            dvGSysVersion.DefaultView.RowFilter = "";
            return version;
        }
        #region GetVersion

        /// <summary>
        /// Only the first row of the view counts. An empty view or a null Version gives 0.
        /// </summary>
        private static double GetVersion(DataView dvGSysVersion)
        {
            if (dvGSysVersion == null) { return 0.0; }
            if (dvGSysVersion.Count == 0) { return 0.0; }
            if (dvGSysVersion[0].Row.IsNull(ColVersion)) { return 0.0; }
            return Convert.ToDouble(dvGSysVersion[0][ColVersion]);
        }
        #endregion

        /// <summary>
        /// Expects the table to exist. Updates the row of the given type, otherwise reuses a row
        /// without a type, and else adds a row.
        /// </summary>
        public static void SetVersion(double value, string type, DataSet db)
        {
            DataTable dtGSysVersion = db.Tables[Name];
            if (dtGSysVersion.Columns[ColType] != null)
            {
                dtGSysVersion.DefaultView.RowFilter = GetRowFilter(type);
            }
            // With a Type column and an empty type, the filter is empty, so this branch runs only
            // for an empty table. The IS NULL filter then finds nothing either, and a new row is
            // added. So the reuse branch only runs with a non-empty type.
            if (dtGSysVersion.DefaultView.Count == 0)
            {
                // No row matches the type, so a row without a type is looked for before adding a
                // new one; the rows of other types keep their versions.
                dtGSysVersion.DefaultView.RowFilter = dtGSysVersion.Columns[ColType] != null ? $"{ColType} IS NULL" : "";
                if (dtGSysVersion.DefaultView.Count == 0)
                {
                    DataRow dtRow = dtGSysVersion.NewRow();
                    dtRow[ColVersion] = value;
                    if (dtGSysVersion.Columns[ColType] != null)
                    {
                        dtRow[ColType] = type;
                    }
                    dtGSysVersion.Rows.Add(dtRow);
                }
                else
                {
                    // Reuses the row without a type for this type.
                    var dr = dtGSysVersion.DefaultView[0];
                    dr[ColVersion] = value;
                    dr[ColType] = type;
                }
            }
            else
            {
                // Only the first matching row is updated; any further rows of the same type keep
                // their values.
                dtGSysVersion.DefaultView[0][ColVersion] = value;
            }
            dtGSysVersion.DefaultView.RowFilter = "";
            // AcceptChanges marks every pending change in the whole DataSet as unchanged, not only
            // the changes to this table.
            db.AcceptChanges();
        }
        #region GetRowFilter

        /// <summary>
        /// Builds a DataView filter expression. For example, type a'b gives Type = 'a''b'. An empty
        /// type gives an empty filter, which shows all rows.
        /// </summary>
        private static string GetRowFilter(string type)
        {
            if (string.IsNullOrEmpty(type))
            {
                return "";
            }
            return "Type = " + Hq(type);
        }

        /// <summary>
        /// Wraps the value in single quotes and doubles each quote inside it, as DataView
        /// expressions require.
        /// </summary>
        private static string Hq(string value)
        {
            return "'" + value.Replace("'", "''") + "'";
        }
        #endregion
    }
    #endregion
}
