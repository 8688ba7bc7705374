/*
 * Describes a view for IDatabase.CreateView and DropView: name, schema, defining SQL, optional
 * primary key, schema binding and auto-column settings.
 */
using System;

namespace CynoDor.Contracts.Data
{
  public interface IViewInfo
  {
    string ViewName { get; set; }

    /// <summary>
    /// Schema der Tabelle (SQLServer)
    /// </summary>
    string ViewSchema { get; set; }

    IIndexInfo PrimaryKey { get; set; }

    string ViewSql { get; set; }

    bool SchemaBinding { get; set; }

    bool AutoColumns { get; set; }

    String AutoColumnsTableName { get; set; }

    String AutoColumnsSchema { get; set; }
  }
}
