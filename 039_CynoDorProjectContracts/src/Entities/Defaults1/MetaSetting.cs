/*
 * Key/value pair stored as two XML attributes, attached to modules, tables and columns.
 */
using System.Xml.Serialization;
using System.Xml;

namespace CynoDor.Project.Contracts.Entities.Defaults1
{
	[XmlRoot("MetaData")]
	public class MetaSetting
	{
		[XmlAttribute("Key")]
		public string Key{ get; set; }
		[XmlAttribute("Value")]
		public string Value { get; set; }
	}
}
