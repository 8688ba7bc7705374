/*
 * A mutable pair of doubles, X and Y, laid out like Point; the parameterless constructor leaves
 * both at 0, and debugger views show only the properties.
 */
using System;
using System.Diagnostics;

namespace CynoDor.Contracts.Gis.Geometry
{
    [CLSCompliant(true)]
    public class Size
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _X;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _Y;
        public double X { get => _X; set => _X = value; }
        public double Y { get => _Y; set => _Y = value; }

        public Size()
        {
        }

        public Size(double x, double y)
        {
            X = x;
            Y = y;
        }
    }
}
