/*
 * Declares two internal enums with fixed numeric values, one for element kinds and one for flags,
 * in an unsigned type.
 */
using Microsoft.Win32.SafeHandles;
using OfficeOpenXml.VBA;

namespace OfficeOpenXml.Utils
{
    #region "CompundDoc internal enums"
    /// <summary>
    /// Numbering starts at one, so the value zero matches no named member.
    /// </summary>
    internal enum STGTY
    {
        STGTY_STORAGE = 1,
        STGTY_STREAM = 2,
        STGTY_LOCKBYTES = 3,
        STGTY_PROPERTY = 4
    }

    
    internal enum STATFLAG : uint
    {
        STATFLAG_DEFAULT = 0,
        STATFLAG_NONAME = 1,
        STATFLAG_NOOPEN = 2
    }; 
    #endregion
}
