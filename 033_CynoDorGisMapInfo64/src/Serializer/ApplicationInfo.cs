/*
 * Only Description and ImageUri are written to and read from XML, as elements; Name and Version
 * exist in memory only.
 */
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    [XmlRoot]
    public class ApplicationInfo
    {
        [XmlIgnore]
        public string Name { get; set; }

        [XmlElement]
        public string Description { get; set; }

        [XmlIgnore]
        public string Version { get; set; }

        [XmlElement]
        public string ImageUri { get; set; }
    }
}
