/*
 * Axis-aligned rectangle held as two X and two Y coordinates, with width and height derived from
 * their differences.
 */
using CynoDor.Gis;
using CynoDor.Gis.Geometry;

namespace CynoDor.Gis.Geometry
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
  public class Rectangle
    {
        public double X1;
        public double X2;
        public double Y1;
        public double Y2;

        public Rectangle()
        { 
        }

        /// <summary>
        /// Corners are not reordered, so Width or Height is negative when X2 &lt; X1 or Y2 &lt; Y1.
        /// </summary>
        public double Width
        {
            get { return X2 - X1; }
        }
        public double Height
        {
            get { return Y2 - Y1; }
        }
  }
}
