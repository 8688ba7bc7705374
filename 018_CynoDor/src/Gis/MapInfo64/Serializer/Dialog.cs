/*
 * Dialog settings for XmlSerializer: Id and Name become attributes, and LabelWidth and EditWidth
 * become child elements.
 */
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    [XmlRoot]
	public class Dialog
	{
		[XmlAttribute]
		public int Id { get; set; }
		[XmlAttribute]
		public string Name { get; set; }
		[XmlElement]
		public int LabelWidth { get; set; }
		[XmlElement]
		public int EditWidth { get; set; }
	}
}
