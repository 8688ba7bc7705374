/*
 * Describes an add-in's application info; XmlIgnore keeps Name and Version out of the XML, so
 * XmlSerializer writes only Description and ImageUri.
 */
using System;


namespace CynoDor.Gis.MapInfo64.SerializerV2.CynoDor.Gis.MapInfo64.Serializer
{
	[System.Xml.Serialization.XmlRoot]
    public class ApplicationInfo
    {
		[System.Xml.Serialization.XmlIgnore]
		public String Name { get; set; }

		[System.Xml.Serialization.XmlElement]
		public String Description { get; set; }

		[System.Xml.Serialization.XmlIgnore]
		public String Version { get; set; }

		[System.Xml.Serialization.XmlElement]
		public String ImageUri { get; set; }
	}
}
