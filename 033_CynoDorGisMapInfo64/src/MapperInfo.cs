/*
 * Reads map window properties through MapBasic MapperInfo and LayerInfo calls, resolving the
 * window lazily to the front window when it was constructed with an id below 1. Tables turns layer
 * names into TableInfo objects through MapInfoGis.Table, so the list entries share that
 * single-entry cache.
 */
using System.Collections.Generic;

namespace CynoDor.Gis.MapInfo64
{
    public class MapperInfo : BaseInfo
    {
        public MapperInfo(int windowId, MapInfoGis mapInfoGis) : base(null, mapInfoGis)
        {
            _windowId = windowId;
        }

        private int _windowId;
        /// <summary>
        /// An id below 1 is replaced by the front window id on the first read and kept from then
        /// on. If no window is in front it stays 0 and is looked up again on the next read.
        /// </summary>
        public int WindowId
        {
            get
            {
                if (_windowId < 1)
                {
                    _windowId = MapInfoGis.FrontWindowId;
                }

                return _windowId;
            }
        }

        public string EditableLayer
        {
            get
            {
                if (WindowId == 0)
                    return string.Empty;
                // The editable-layer count is passed to LayerInfo as the layer number.
                var count = GetMapperInfoInt(MapperInfoAttribute.NumEditableLayers);
                if (count <= 0)
                    return string.Empty;
                return Eval($"LayerInfo({WindowId}, {count}, 1)");
            }
        }

        public List<TableInfo> Tables
        {
            get
            {
                var result = new List<TableInfo>();
                var layers = GetMapperInfoInt(MapperInfoAttribute.Layers);
                // Layers are numbered from 1. A layer is kept only when LayerInfo attribute 24
                // evaluates to 0, and attribute 1 supplies its name.
                for (var i = 1; i <= layers; i++)
                {
                    if (EvalInt($"LayerInfo({WindowId}, {i}, 24)") == 0)
                    {
                        var mi = Eval($"LayerInfo({WindowId}, {i}, 1)");
                        var info = MapInfoGis.Table(mi);
                        result.Add(info);
                    }
                }

                return result;
            }
        }

        public double MinX => GetMapperInfoDouble(MapperInfoAttribute.MinX);

        public double MaxX => GetMapperInfoDouble(MapperInfoAttribute.MaxX);

        public double MinY => GetMapperInfoDouble(MapperInfoAttribute.MinY);

        public double MaxY => GetMapperInfoDouble(MapperInfoAttribute.MaxY);

        private double GetMapperInfoDouble(MapperInfoAttribute attribute)
        {
            return EvalDouble($"MapperInfo({WindowId}, {(int)attribute})");
        }

        private int GetMapperInfoInt(MapperInfoAttribute attribute)
        {
            return EvalInt($"MapperInfo({WindowId}, {(int)attribute})");
        }

        /// <summary>
        /// Each value is the attribute code passed as the second argument of MapperInfo.
        /// </summary>
        private enum MapperInfoAttribute
        {
            MinX = 5,
            MinY = 6,
            MaxX = 7,
            MaxY = 8,
            Layers = 9,
            NumEditableLayers = 10
        }
    }
}
