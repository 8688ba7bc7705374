/*
 * One module's XML settings: a Name attribute, Tables and module-level MetaDatas, both lists
 * starting empty. XmlElement on a list writes each item as a repeated element with no wrapper.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml;

namespace CynoDor.Project.Contracts.Entities.Defaults1
{
	[XmlRoot("ModuleSetting")]
	public class ModuleSetting
	{
		[XmlAttribute("Name")]
		public string Name { get; set; }
		[XmlElement("Tables")]
		public List<TableSetting> Tables { get; set; }
		[XmlElement("MetaDatas")]
		public List<MetaSetting> MetaDatas { get; set; }
		public ModuleSetting()
		{
			Tables = new List<TableSetting>();
			MetaDatas = new List<MetaSetting>();
		}
	}
}
