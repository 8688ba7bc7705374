using System;

namespace CynoDor.Contracts.Data
{
  [CLSCompliant(true)]
  public interface IColumnInfo
  {
    String ColumnName { get; set; }

    String DataTypeFullName { get; set; }

    int ColumnSize { get; set; }

    string DefaultValue { get; set; }

    bool AllowNull { get; set; }

    int ColumnDecimalPlaces { get; set; }

    int Position { get; set; }

  /// <summary>
  /// Automatische Werte, Feld wird von Datenbank bei erstellen einer neuen Zeile gefüllt.
  /// </summary>
    bool AutoValue { get; set; }

    bool Equals(IColumnInfo other);

    /// <summary>
    /// Same comparison as above with an extra flag.
    /// </summary>
    bool Equals(IColumnInfo other, bool ignoreNullable);

    /// <summary>
    /// This overload compares two given column infos rather than this instance against another.
    /// </summary>
    bool Equals(IColumnInfo x, IColumnInfo y, bool ignoreNullable);
  }
}
