/*
 * Describes a view: its SQL, primary key, schema-binding switch and auto-column settings. Unlike
 * ITableInfo, the auto-column settings here also carry a schema.
 */
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Data
{
  [ComVisible(false)]
  public interface IViewInfo
  {
    string ViewName { get; set; }
    string ViewSchema { get; set; }
    IIndexInfo PrimaryKey { get; set; }
    string ViewSql { get; set; }
    bool SchemaBinding { get; set; }
    bool AutoColumns { get; set; }
    string AutoColumnsTableName { get; set; }
    string AutoColumnsSchema { get; set; }
  }
}
