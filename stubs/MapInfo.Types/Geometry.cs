// Stand-in for MapInfo Pro's .NET API (MapInfo.Types.dll, namespace MapInfo.Geometry): a point in double precision.
namespace MapInfo.Geometry
{
    public struct DPoint
    {
        public DPoint(double x, double y)
        {
            X = x;
            Y = y;
        }

        public double X { get; }
        public double Y { get; }
    }
}
