/*
 * A rectangle held as two corners in public fields; Width and Height are computed on each read, so
 * (0, 0, 4, 3) gives 4 and 3, and swapped corners give negative values.
 */
using System;

namespace CynoDor.Contracts.Gis.Geometry
{
    [CLSCompliant(true)]
    public class Rectangle
    {
        public double X1;
        public double X2;
        public double Y1;
        public double Y2;
        public double Width => X2 - X1;
        public double Height => Y2 - Y1;

        public Rectangle()
        {
        }

        public Rectangle(double x1, double y1, double x2, double y2)
        {
            this.X1 = x1;
            this.Y1 = y1;
            this.X2 = x2;
            this.Y2 = y2;
        }
    }
}
