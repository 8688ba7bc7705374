/*
 * Counts the open MapInfo windows by evaluating NumWindows(), giving 0 if the call fails or
 * returns no integer.
 */
namespace CynoDor.Gis.MapInfo64
{
    public class WindowsInfo : BaseInfo
    {
        public WindowsInfo(MapInfoGis mapInfoGis) : base(null, mapInfoGis)
        {
        }

        public int Count => EvalInt($"NumWindows()");
    }
}
