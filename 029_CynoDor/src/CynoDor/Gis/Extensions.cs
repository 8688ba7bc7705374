/*
 * Classifies table storage kinds: one check picks out MapInfo tables, and the other treats every
 * kind except Unknown and MapInfo as a database.
 */
using System.Xml.Linq;
using MapInfo;
using IGisData;
namespace CynoDor.Gis
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public static class Extensions
    {

        public static bool IsMi(ITable.TableType tblType)
        {
            return (tblType == ITable.TableType.MapInfo);
        }

        public static bool IsDatabase(ITable.TableType tblType)
        {
            // Any enum value not listed here falls to the default branch and counts as a database.
            switch (tblType)
            {
                case ITable.TableType.Unknown:
                case ITable.TableType.MapInfo:
                    return false;
                default:
                    return true;
            }
        }
    }

}
