using System.Xml.Serialization;
using CynoDor.Gis.MapInfo64.SerializerV1;
using System;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    /// <summary>
    /// 'Class' representing the Mapinfo .XML 'data' object.
    /// </summary>
    [XmlRoot]
    public class Data
    {
        /// <summary>
        /// Not serialized, so the identifier exists only in memory and is not kept in the XML.
        /// </summary>
        [XmlIgnore]
        public Guid DataId { get; set; }

        [XmlAttribute]
        public string Name { get; set; }

        [XmlElement]
        public string Value { get; set; }
    }
}
