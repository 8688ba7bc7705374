using System;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;
using System.Data;
using DataTools;
using CynoDor.Contracts.Data;
using CynoDor.Data.ADO;

namespace CynoDor.Data.Tables
{
	[ComVisible(false)]
	public class GSysVersion
	{

		#region Constants

		public const string TBL_NAME = "GSysVersion";
		public const string COL_VERSION = "Version";
		public const string COL_TYPE = "Type";

		#endregion

		public GSysVersion()
		{
		}


		#region Get Information

		public static TableInfo GetTableInfo()
		{
			TableInfo ti = new TableInfo();
			ti.TableName = TBL_NAME;

			ColumnInfo ciVersion = new ColumnInfo();
			ciVersion.ColumnName = COL_VERSION;
			ciVersion.DataTypeFullName = typeof (double).FullName;
			// добавлено поле Type
			ti.ColumnInfos.Add(ciVersion);
			ColumnInfo ciType = new ColumnInfo{ColumnName = COL_TYPE, DataTypeFullName = typeof(String).FullName, ColumnSize = 50, AllowNull = true};
			ti.ColumnInfos.Add(ciType);


			// Type is the primary key, so each type keeps one row with its own version.
			IndexInfo ii = new IndexInfo {TableName = TBL_NAME, IndexName = "PK_" + TBL_NAME, PrimaryKey = true};
			ii.ColumnInfos.Add(ciType);
			ti.PrimaryKey = ii;

			return ti;
		}

		public static double GetVersion(IDatabase db, string type) // параметр для поиска версии определенного типа
		{

			double v = 0;

			// A missing table reads as version 0.
			if (db.TableExists(TBL_NAME, ""))
			{
				var dtv = db.GetDataTable(TBL_NAME);
				if (dtv.Columns[COL_TYPE] != null) // проверка типа. Если в бд еще не заведена колонка для поиска по типам, то ее и нет!
				{
					dtv.DefaultView.RowFilter = GetRowFilter(type);
				}
				v = GetVersion(dtv.DefaultView);
				// DefaultView belongs to the table, so the filter is cleared for later users.
				dtv.DefaultView.RowFilter = "";
			}
			return v;
		}

		/// <summary>
		/// Only the first row in view order counts; no rows or a null version give 0.
		/// </summary>
		static Double GetVersion(DataView dvGSysVersion)
		{
			if (dvGSysVersion == null)
				return 0;

			if (dvGSysVersion.Count == 0)
				return 0;

			if (dvGSysVersion[0].Row.IsNull(COL_VERSION))
				return 0;

			return Conversions.ToDouble(dvGSysVersion[0][COL_VERSION]);
		}

		public static void SetVersion(double value, string type, IDatabase db) // параметр для определения версии определенного типа
		{
			DataTable dt = db.GetDataTable(TBL_NAME);

			if (dt.Columns[COL_TYPE] != null) // проверка типа. Если в бд еще не заведена колонка для поиска по типам, то ее и нет!
			{
				dt.DefaultView.RowFilter = GetRowFilter(type);
			}
			if (dt.DefaultView.Count == 0)
			{
				// If no row has this type, a row without a type (written before the Type column) is
				// reused and tagged; else a new row is added, so other types keep their rows.
				dt.DefaultView.RowFilter = dt.Columns[COL_TYPE] != null ? $"{COL_TYPE} IS NULL" : "";
				if (dt.DefaultView.Count == 0)
				{
					DataRow dr = dt.NewRow();
					dr[COL_VERSION] = value;
					if (dt.Columns[COL_TYPE] != null)
						dr[COL_TYPE] = type;
					dt.Rows.Add(dr);
				}
				else
				{
					DataRowView dr = dt.DefaultView[0];
					dr[COL_VERSION] = value;
					dr[COL_TYPE] = type;
				}
			}
			else
			{
				dt.DefaultView[0][COL_VERSION] = value;
			}
			
			dt.DefaultView.RowFilter = ""; // обязательно очищаем фильтр, иначе не сработает обновление табицы вначале.
			db.UpdateDataTable(dt);
		}

		private static string GetRowFilter(string type)
		{
			// A null or empty type gives no filter, so the first row is read or written whatever
			// its type.
			return !string.IsNullOrEmpty(type) ? $"{COL_TYPE} = {Tools.HQ(ref type)}" : "";
		}
		#endregion
	}
}
