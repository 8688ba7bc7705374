/*
 * Describes a trigger by table, schema, name and function; TriggerType is a flags enum, so Insert
 * | Delete gives 5.
 */
using System;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true), Flags()]
  public enum TriggerType : byte
  {
    Insert = 1,
    Update = 2,
    Delete = 4
  }

  [CLSCompliant(true)]
  public interface ITriggerInfo
  {
    String TableName { get; set; }

    String SchemaName { get; set; }

    TriggerType TriggerType { get; set; }

    String TriggerFunction { get; set; }

    String TriggerName { get; set; }
  }
}
