/*
 * Static ADO.NET helpers: one wraps a string as a quoted SQL literal, the other adds a DataTable
 * to a DataSet and reapplies its default view's add, edit and delete flags.
 */
using System;
using System.Data;

namespace CynoDor.Data.ADO
{
	[System.Runtime.InteropServices.ComVisible(false)]public class Tools		
    {
		
		public static string HQ(ref string value) {
		   // Each single quote is doubled, so O'Brien becomes 'O''Brien'.
		   return "'" + value.Replace("'", "''") + "'";
		}		 

		public static void AddDataTable(DataTable dt, ref DataSet ds) {
		   bool allowNew = dt.DefaultView.AllowNew;
		   bool allowEdit = dt.DefaultView.AllowEdit;
		   bool allowDel = dt.DefaultView.AllowDelete;
		   
		   ds.Tables.Add(dt);
		   
		   // The table is found again by name to set the flags captured before Add.
		   ds.Tables[dt.TableName].DefaultView.AllowNew = allowNew;
		   ds.Tables[dt.TableName].DefaultView.AllowEdit = allowEdit;
		   ds.Tables[dt.TableName].DefaultView.AllowDelete = allowDel;
		 }
	}    
}
