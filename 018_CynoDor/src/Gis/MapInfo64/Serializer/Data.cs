/*
 * Name-value pair for XmlSerializer: Name is an attribute, Value an element, and DataId stays out
 * of the XML.
 */
using System;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    [XmlRoot]
	public class Data
	{
		[XmlIgnore]
		public Guid DataId { get; set; }
		[XmlAttribute]
		public string Name { get; set; }
		[XmlElement]
		public string Value { get; set; }
	}
}
