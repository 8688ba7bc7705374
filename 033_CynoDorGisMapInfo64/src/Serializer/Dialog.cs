/*
 * Holds a dialog's settings for XML serialization, with Id and Name written as attributes and
 * LabelWidth and EditWidth written as child elements.
 */
using System.Xml;
using System.Xml.Serialization;
using CynoDor.Gis.MapInfo64.Contracts;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    /// <summary>
	/// remarks/Dialog Element
	/// </summary>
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
