/*
 * A mutable pair of double coordinates that starts at (0, 0) unless the two-argument constructor
 * sets X and Y; the debugger shows only the properties, not their hidden backing fields.
 */
using System;
using System.Diagnostics;

namespace CynoDor.Contracts.Gis.Geometry
{
    [CLSCompliant(true)]
    public class Point
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _X;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _Y;
        public double X { get => _X; set => _X = value; }
        public double Y { get => _Y; set => _Y = value; }

        public Point()
        {
        }

        public Point(double x, double y)
        {
            X = x;
            Y = y;
        }
    }
}
