using System;
using System.Collections.Generic;
using System.Globalization;

namespace CynoDor.MapAndReport.Tools.MapInfoExport
{
    internal class MapProperties
    {
        /// <summary>
        /// Image Name from report to compare with the mapproperty from sql statement. if empty -> default image
        /// </summary>
        public string ImageName { get; }
        /// <summary>
        /// Scale Type
        /// </summary>
        public ScaleType ScaleType { get; }
        /// <summary>
        /// If scale set as value this contains the value
        /// </summary>
        public double ScaleValue { get; set; }
        /// <summary>
        /// In case Scale is Selection there is a padding around the object. This is the padding
        /// </summary>
        public float Padding { get; }
        /// <summary>
        /// A List of layers
        /// </summary>
        public List<Layer> LayerList { get;}

        public string Style { get; set; }

        public MapProperties(string imageName, ScaleType type, List<Layer> layerList = null, float padding = 10)
        {
            ImageName = imageName;
            // A null image name makes this instance the shared default for MapImage, so
            // constructing it has a global side effect.
            if (imageName == null)
            {
                MapImage.DefaultMapProperties = this;
            }
            ScaleType = type;
            LayerList = layerList ?? new List<Layer>();
            // Padding only applies when the scale fits the selection; for any other scale type it
            // is 0.
            Padding = type == ScaleType.Selection ? padding : 0;
        }

        public MapProperties(string imageName, float fixedValue, List<Layer> layerList = null) : this(imageName, ScaleType.Value, layerList)
        {
            ScaleValue = fixedValue;
        }

        public string ScaleString()
        {
            // The scale is truncated, not rounded, e.g. 2500.9 gives "1:2500".
            return $"1:{((int)ScaleValue).ToString(CultureInfo.InvariantCulture)}";
        }

    }
}
