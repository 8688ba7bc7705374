/*
 * Holds an axis-aligned rectangle as four independent doubles behind plain get/set properties;
 * nothing keeps MinX at most MaxX or MinY at most MaxY, so callers must keep that order
 * themselves.
 */
using System;
using System.Runtime.InteropServices;

namespace CynoDor.Data
{
	[CLSCompliant(true)]
	[ComVisible(false)]
	public class Bounds
	{
		private double _MinX;

		private double _MinY;

		private double _MaxX;

		private double _MaxY;

		public double MinX
		{
			get
			{
				return _MinX;
			}
			set
			{
				_MinX = value;
			}
		}

		public double MinY
		{
			get
			{
				return _MinY;
			}
			set
			{
				_MinY = value;
			}
		}

		public double MaxX
		{
			get
			{
				return _MaxX;
			}
			set
			{
				_MaxX = value;
			}
		}

		public double MaxY
		{
			get
			{
				return _MaxY;
			}
			set
			{
				_MaxY = value;
			}
		}
	}
}
