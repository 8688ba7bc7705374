/*
 * Describes a trigger on a table, the function it runs, and a TriggerType flags value for the
 * statements that fire it.
 */
using System;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true), ComVisible(false)]
  public interface ITriggerInfo
  {
    string TableName { get; set; }
    string SchemaName { get; set; }
    TriggerType TriggerType { get; set; }
    string TriggerFunction { get; set; }
    string TriggerName { get; set; }
  }

  /// <summary>
  ///   Trigger
  /// </summary>
  [CLSCompliant(true), ComVisible(false), Flags]
  public enum TriggerType : byte
  {
    /// <summary>
    /// The values are powers of two, so they combine: Insert | Delete is 0x05. Zero has no named
    /// member.
    /// </summary>
    Insert = 0x01,
    Update = 0x02,
    Delete = 0x04
  }
}
