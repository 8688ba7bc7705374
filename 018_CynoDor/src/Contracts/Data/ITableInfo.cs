/*
 * Describes a table's full structure: columns, primary key, indexes, relationships and triggers.
 * This is the shape that IDatabase.CreateTable takes and GetTableInfo returns, and it also offers
 * column lookups by name.
 */
using System;
using System.Collections.Generic;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true)]
  public interface ITableInfo
  {
    string TableName { get; set; }

    /// <summary>
    /// Schema der Tabelle (SQLServer)
    /// </summary>
    string TableSchema { get; set; }

    IIndexInfo PrimaryKey { get; set; }

    List<IColumnInfo> ColumnInfos { get; }

    List<IIndexInfo> IndexInfos { get; }

    List<IRelationShipInfo> RelationShipInfos { get; }

    List<ITriggerInfo> TriggerInfos { get; }

    bool AutoColumns { get; set; }

    String AutoColumnsTableName { get; set; }

    bool ContainsColumn(string columnName);

    IColumnInfo GetColumnInfo(string columnName);

    List<string> GetColumnNames();
  }
}
