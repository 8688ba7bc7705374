/*
 * Reads table metadata and relation lists from the GIS host, either through evaluated expressions
 * (MiEval) or through the global DataGis table objects. GetMetaData joins a key's value with its
 * numbered continuation keys, and the exporter uses it to decide how each relation is read.
 * GetAllRelations lists the current selection first and then every other open table in sorted
 * order. GetRelationsByGroup builds on that list, assigning groups from gmGroupTable and placing
 * ungrouped temporary tables in a queries group.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using CynoDor.Exporter.Models.Model;
using CynoDor.Exporter.Properties;
using CynoDor.Extensions;

namespace CynoDor.Exporter.Models
{
    public class GisProvider
    {
        /// <summary>
        /// Returns "" for tables that are not open or are temporary. Otherwise the base value has
        /// the values of key\+1, key\+2, and so on appended until one is empty or a lookup throws;
        /// for example, if key\+1 gives "abc" and key\+2 gives "", the result is base + "abc".
        /// </summary>
        public static string GetMetaData(string tableName, string key)
        {
            if (!Globals.Info.DataGis.Table(tableName).Open || Globals.Info.DataGis.Table(tableName).Temporary) return "";
            var result = GetSingleMetaData(tableName, key);
            bool read = true;
            int i = 1;
            while (read)
            {
                try
                {
                    var key1 = $"{key}\\+{i}";
                    var r = GetSingleMetaData(tableName, key1);
                    read = string.IsNullOrEmpty(r) == false;
                    result += r;
                    i++;
                }
                catch (System.Exception)
                {
                    read = false;
                }
            }
            return result;
        }

        public static string GetSingleMetaData(string tableName, string key)
        {
            // Only the key is wrapped in double quotes; tableName is inserted into the expression
            // as it stands.
            var query = "GetMetadata$(" + tableName + ", " + key.Quote("\"", "\"") +")";
            return Globals.Info.AppGis.MiEval(query, true);
        }

        public static IEnumerable<System.Data.DataTable> GetDataTables(List<string> tableList)
        {
            return Globals.Info.DataGis.ExportData(tableList);
        }

        public static RelationCollection GetAllRelations()
        {
            var result = new RelationCollection();
            var selName = "";
            var selTableName = "";
            // A selection with rows becomes the first entry and is marked Selected, and its name
            // is later filtered out so it is not listed twice.
            if (Globals.Info.DataGis.Selection.RowCount > 0)
            {
                selName = Globals.Info.DataGis.Selection.Name;
                result.Add(new Relation {Alias = Resources.Selection + " (" + selName + ")", Name = selName, Selected = true});
                Globals.Info.DataGis.CreateSelectionFromTable(Globals.Info.DataGis.Selection.Name, Globals.Info.DataGis.Selection.BaseTableName);
            }
            else
            {
                // With no selection, the name from WindowInfo attribute 10 is used to pre-select a
                // table only when attribute 3 evaluates to 2; int.Parse throws if the returned
                // text is not numeric.
                string tmp = Globals.Info.AppGis.MiEval("WindowInfo(FrontWindow(),3)", false);
                if (!string.IsNullOrEmpty(tmp) && int.Parse(tmp)==2)
                {
                    selTableName = Globals.Info.AppGis.MiEval("WindowInfo(FrontWindow(),10)", false);
                    
                }
            }
            
                           
            // All remaining table names are sorted with the default string ordering and are
            // selected only if they match selTableName.
            result.AddRange(Globals.Info.AppGis.Tables.GetList(true).Where(r=>r!=selName).OrderBy(r=>r).Select(r=>new Relation { Name = r, Selected = r== selTableName}));
            return result;
        }

        public static RelationCollection GetRelationsByGroup()
        {
            var result = GetAllRelations();

            if (Globals.Info.DataGis.Table("gmGroupTable").Open)
            {
                var t = Globals.Info.DataGis.Table("gmGroupTable").GetDataTable();
                if (t.Columns.Contains("TableName") && t.Columns.Contains("GroupName"))
                {
                    foreach (var rel in result)
                    {
                        // A relation gets a group only when exactly one row names it, so zero or
                        // duplicate rows leave Group empty.
                        if (t.AsEnumerable().Count(r => r.Field<string>("TableName") == rel.Name)==1)
                        {
                            rel.Group = t.AsEnumerable().Where(r=>r.Field<string>("TableName")==rel.Name).Select(r=>r.Field<string>("GroupName")).First().ToString();
                            rel.GroupAlias = rel.Group;
                        }
                    }
                }
            }
            
           
            // Temporary tables that are still ungrouped go into the queries group, and Group
            // carries a "_" prefix that GroupAlias does not.
            foreach (var rel in result.Where(r=>string.IsNullOrEmpty(r.Group) && Globals.Info.DataGis.Table(r.Name).Temporary))
            {
                rel.Group = "_" + Resources.Queries;
                rel.GroupAlias = Resources.Queries; 
            }

            return result;
        }
    }
}
