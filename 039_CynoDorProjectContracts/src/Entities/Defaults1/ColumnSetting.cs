/*
 * XML shape of one column's settings: Name as an attribute and a MetaDatas list that starts empty
 * rather than null.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml;

namespace CynoDor.Project.Contracts.Entities.Defaults1
{
	[XmlRoot("Column")]
	public class ColumnSetting
	{
		[XmlAttribute("Name")]
		public string Name { get; set; }
		[XmlElement("MetaDatas")]
		public List<MetaSetting> MetaDatas { get; set; }
		public ColumnSetting()
		{
			MetaDatas = new List<MetaSetting>();
		}
	}
}
