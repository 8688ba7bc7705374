/*
 * Sorts a Gis.IGis.TableType value into one of three cases: Unknown means unset, only MapInfo
 * passes IsMi, and IsDb holds for every other value.
 */
namespace CynoDor.Contracts
{
    public static class Extensions
    {

        public static bool IsUnset(Gis.IGis.TableType tableType)
        {
            return tableType == Gis.IGis.TableType.Unknown;
        }

        public static bool IsMi(Gis.IGis.TableType tblType)
        {
            return tblType == Gis.IGis.TableType.MapInfo;
        }

        public static bool IsDb(Gis.IGis.TableType tblType)
        {
            return tblType != Gis.IGis.TableType.MapInfo && tblType != Gis.IGis.TableType.Unknown;
        }
    }
}
