/*
 * One table's XML settings: a Name attribute, Columns and table-level MetaDatas, both lists
 * created empty and written as unwrapped repeated elements.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml;

namespace CynoDor.Project.Contracts.Entities.Defaults1
{
	[XmlRoot("Table")]
	public class TableSetting
	{
		[XmlAttribute("Name")]
		public string Name { get; set; }
		[XmlElement("Columns")]
		public List<ColumnSetting> Columns { get; set; }
		[XmlElement("MetaDatas")]
		public List<MetaSetting> MetaDatas { get; set; }
		public TableSetting()
		{
			Columns = new List<ColumnSetting>();
			MetaDatas = new List<MetaSetting>();
		}
	}
}
