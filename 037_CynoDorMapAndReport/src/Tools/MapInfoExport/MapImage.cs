/*
 * Describes one exported map picture: its map window id, the bounds and center of the area shown,
 * the target image and file type, and the layers added for it. `MapProperties` is recomputed on
 * every read from the owning exporter. With scale type `Map`, the getter copies the exporter's
 * initial map scale factor. With scale type `Selection`, it fits the selection into the image
 * width and height in millimeters, using the configured padding. The getter writes the scale into
 * the stored properties object, so reading it changes that shared object.
 */
using System.Collections.Generic;
using CynoDor.Gis.MapInfo;
using CynoDor.Shared;
using Microsoft.ReportingServices.RdlObjectModel;
using Point = CynoDor.Contracts.Gis.Geometry.Point;
using Rectangle = CynoDor.Contracts.Gis.Geometry.Rectangle;

namespace CynoDor.MapAndReport.Tools.MapInfoExport
{
	internal class MapImage
	{
		public static MapProperties DefaultMapProperties
		{
			// Created on the first read, then reused by every `MapImage` built without its own
			// properties, unless the setter replaces it.
			get { return _defaultMapProperties ?? (_defaultMapProperties = new MapProperties(null, 1000f, null)); }
            set { _defaultMapProperties = value; }
		}

		public int WindowId;
		public double MinX;
		public double MaxX;
		public double MinY;
		public double MaxY;
		public double CenterX;
		public double CenterY;
		public readonly Image Image;
		public MapInfoExporter.ImageFileType FileType;
		public readonly List<Layer> DynamicLayers = new List<Layer>();

		private MapInfoExporter MapInfoExporter { get; }
		private static MapProperties _defaultMapProperties;

		private MapProperties _mapProperties;
		public MapProperties MapProperties
		{
			get
			{
				if (_mapProperties.ScaleType == ScaleType.Map)
				{
					_mapProperties.ScaleValue = MapInfoExporter.InitialState.MapScaleFactor;
				}
				else if (_mapProperties.ScaleType == ScaleType.Selection)
				{
					_mapProperties.ScaleValue = MapInfoExporter.GetScaleFittingToSelection(
                        Image.Width.ToMillimeters(), Image.Height.ToMillimeters(), _mapProperties.Padding);
				}

				return _mapProperties;
			}
			// A null argument falls back to the shared default, so `_mapProperties` is never null
			// after construction.
			private set { _mapProperties = value ?? DefaultMapProperties; }
		}

		public void UpdateBounds(Rectangle bounds)
		{
			// Copies the rectangle's corners as given; the code does not reorder them, so `MinX`
			// is greater than `MaxX` if `X1` is greater than `X2`.
			MinX = bounds.X1;
			MaxX = bounds.X2;
			MinY = bounds.Y1;
			MaxY = bounds.Y2;
		}

		public void UpdateCenter(Point centerPoint)
		{
			CenterX = centerPoint.X;
			CenterY = centerPoint.Y;
		}

		public MapImage(MapInfoExporter mapInfoExporter, Image image = null, MapProperties mapProperties = null,  int windowId = -1)
		{
			MapInfoExporter = mapInfoExporter;
			Image = image;
			WindowId = windowId;
			MapProperties = mapProperties;
		}
	}
}
