/*
 * Describes one column as a Column element whose name, data type and length are all kept as string
 * attributes.
 */
using System.Windows.Annotations;
using System.Xml.Serialization;

namespace CynoDor.Project.Contracts.Entities
{
    [XmlRoot("Column")]
    public class RecyleBinMetaDataColumn
    {
        [XmlAttribute("Name")]
        public string Name { get; set; }

        [XmlAttribute("DataType")]
        public string DataType { get; set; }

        [XmlAttribute("DataTypeLength")]
        public string DataTypeLength { get; set; }
    }
}
