/*
 * Key-value entry: Key is an attribute, Value is a child element, and ResourceId is not
 * serialized.
 */
using System;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.SerializerV1
{
    [XmlRoot]
    public class Resource
    {
        [XmlIgnore]
        public Guid ResourceId { get; set; }

        [XmlAttribute]
        public string Key { get; set; }

        [XmlElement]
        public string Value { get; set; }
    }
}
