/*
 * Holds a table's metadata: name, schema, primary key and auto-column settings, plus lists of
 * columns, indexes, relationships and triggers. The lists are get-only, so callers fill them in
 * place rather than replacing them.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true), ComVisible(false)]
  public interface ITableInfo
  {
    string TableName { get; set; }
    string TableSchema { get; set; }
    IIndexInfo PrimaryKey { get; set; }
    bool AutoColumns { get; set; }
    string AutoColumnsTableName { get; set; }
    List<IColumnInfo> ColumnInfos { get; }
    List<IIndexInfo> IndexInfos { get; }
    List<IRelationShipInfo> RelationShipInfos { get; }
    List<ITriggerInfo> TriggerInfos { get; }

    bool ContainsColumn(string columnName);
    IColumnInfo GetColumnInfo(string columnName);
    List<string> GetColumnNames();
  }
}
