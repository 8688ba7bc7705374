/*
 * Static helpers for a DataTable: checking whether any row is in chosen row states, removing a
 * column only if it exists, and setting a one-column primary key. Each helper returns false or
 * null for a null table instead of throwing.
 */
using System.Data;

namespace System.Runtime.CompilerServices
{
    [Runtime.InteropServices.ComVisible(false)]
    public static class DataTableExtensions
    {
        public static bool HasChanges(System.Data.DataTable dataTable)
        {
            // With no flags given, only Added, Deleted or Modified rows count, so a table holding
            // only Unchanged rows gives false.
            return dataTable != null ? HasChanges(dataTable, DataRowState.Added | DataRowState.Deleted | DataRowState.Modified) : false;
        }
        public static bool HasChanges(System.Data.DataTable dataTable, DataRowState rowStates)
        {
            if (dataTable == null) return false;
            // Rejects any bit outside the five DataRowState flags, so a value of 32 throws while
            // any mix of the defined flags passes.
            if ((rowStates & ~(DataRowState.Detached | DataRowState.Unchanged | DataRowState.Added | DataRowState.Deleted | DataRowState.Modified)) != 0)
            {
                throw new ArgumentOutOfRangeException("dataTable", "ungültiger Rowstate");
            }

            for (int i = 0; i <= dataTable.Rows.Count - 1; i++)
            {
                // A row matches if it shares any flag with rowStates, so passing Unchanged alone
                // gives true for a freshly loaded table.
                if ((dataTable.Rows[i].RowState & rowStates) != 0)
                    return true;
            }

            return false;
        }
        public static DataTable RemoveColumn(DataTable dt, string col)
        {
            if (dt == null) return null;
            if (dt.Columns.Contains(col)) {
                dt.Columns.Remove(col);
            }
            return dt;
        }
        public static DataTable SetPrimaryKey(DataTable dt, string col)
        {
            if (dt == null) return null;
            dt.PrimaryKey = new DataColumn[] { dt.Columns[col] };
            return dt;
        }
    }
}
