using System;
using System.Diagnostics;

namespace CynoDor.Contracts.Data
{
  /// <summary>
  /// A rectangular bounding box defined in a coordinate system that is relevant to the owner and consumer.
  /// </summary>
  [CLSCompliant(true)]
  public class Bounds
  {
    /// <summary>
    /// Empty constructor.
    /// </summary>
    public Bounds()
    {
    }

    /// <summary>
    /// Minimum X value.
    /// </summary>
    public double MinX
    {
      get
      {
        // Reads 0 until set, since the empty constructor leaves every field at its default.
        Double getTemp = this._MinX;
        return getTemp;
      }

      // Stores the value as given; nothing here keeps MinX at or below MaxX, and NaN or infinity
      // is accepted.
      set
      {
        this._MinX = value;
      }
    }

    /// <summary>
    /// Hidden in the debugger so only the MinX property shows, not both property and field.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Double _MinX;

    /// <summary>
    /// Minimum Y value.
    /// </summary>
    public double MinY
    {
      get
      {
        Double getTemp = this._MinY;
        return getTemp;
      }

      set
      {
        this._MinY = value;
      }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Double _MinY;

    /// <summary>
    /// Maximum X value.
    /// </summary>
    public double MaxX
    {
      get
      {
        Double getTemp = this._MaxX;
        return getTemp;
      }

      set
      {
        this._MaxX = value;
      }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Double _MaxX;

    /// <summary>
    /// Maximum Y value.
    /// </summary>
    public double MaxY
    {
      get
      {
        Double getTemp = this._MaxY;
        return getTemp;
      }

      set
      {
        this._MaxY = value;
      }
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Double _MaxY;
  }
}
