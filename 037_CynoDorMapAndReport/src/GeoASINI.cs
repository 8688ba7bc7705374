/*
 * Exposes settings from the Allgemein section of an IniFile: a directory string read and written
 * on each access, and a debug mode read once and then cached.
 */
using CynoDor.Shared.Tools;

namespace CynoDor.MapAndReport
{
  internal class GeoASINI
  {
#pragma warning disable 1591
    public enum DebugTypeEnum
    {
      None = 0,
      File = 1,
      Database = 2
    }
#pragma warning restore 1591

    public GeoASINI(IniFile ini) => Ini = ini;
    public IniFile Ini { get; }

    public string CynoDorDir
    {
      get { return Ini.GetString("Allgemein", "CynoDorDir", ""); }
      set { Ini.WriteString("Allgemein", "CynoDorDir", value); }
    }

    DebugTypeEnum _debugType;
    bool DebugTypeInit { get; set; }

    public DebugTypeEnum DebugType
    {
      get
      {
        if (DebugTypeInit == false)
        {
          // Stored integers 1 and 2 map to File and Database; any other value, including the
          // default 0 for a missing key, gives None.
          switch (Ini.GetInteger("Allgemein", "DebugType", 0))
          {
            case 1:
              _debugType = DebugTypeEnum.File;
              break;
            case 2:
              _debugType = DebugTypeEnum.Database;
              break;
            default:
              _debugType = DebugTypeEnum.None;
              break;
          }
          DebugTypeInit = true;
        }
        return _debugType;
      }

      set
      {
        // Comparing through the getter loads the cached value first, so the file is written only
        // on an actual change.
        if (DebugType != value)
        {
          _debugType = value;
          Ini.WriteInteger("Allgemein", "DebugType", (int) value);
        }
      }
    }
  }
}
