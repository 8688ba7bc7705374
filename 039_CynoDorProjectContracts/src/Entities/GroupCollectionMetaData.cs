/*
 * Describes metadata XML whose MetaData root holds repeated Tables and Groups elements, each with
 * an ID and an Action attribute. Serialize and Deserialize both use the shared Helpers string
 * routines. Deserialize first renames Group tags to Groups so they bind to the Groups list.
 */
using System;
using System.Collections.Generic;
using System.Windows.Annotations;
using System.Xml.Serialization;

namespace CynoDor.Project.Contracts.Entities
{
    [XmlRoot("Table")]
    public class GroupCollectionMetaDataTable
    {
        [XmlAttribute("TableID")]
        public Guid Id { get; set; }

        [XmlAttribute("Action")]
        public string Action { get; set; }
    }

    [XmlRoot("Group")]
    public class GroupCollectionMetaDataGroup
    {
        [XmlAttribute("GroupID")]
        public string Name { get; set; }

        [XmlAttribute("Action")]
        public string Action { get; set; }
    }

    [XmlRoot("MetaData")]
    public class GroupCollectionMetaData
    {
        public string Serialize()
        {
            return Helpers.SerializeToString<GroupCollectionMetaData>(this, false);
        }

        public static GroupCollectionMetaData Deserialize(string xmlstring)
        {
            return Helpers.DeserializeFromString<GroupCollectionMetaData>(PrepareXmlString(xmlstring), false);
        }

        private static string PrepareXmlString(string xmlstring)
        {
            // Only the exact text "<Group>" and "</Group>" is rewritten, so tags with attributes
            // or self-closing tags stay as they are. An existing "<Groups>" is untouched because
            // it does not contain "<Group>". Null input is passed on as null.
            return xmlstring?.Replace("<Group>", "<Groups>").Replace("</Group>", "</Groups>");
        }


        /// <summary>
        /// XmlElement on a list means no wrapper element: each table is its own Tables element
        /// directly under MetaData.
        /// </summary>
        [XmlElement("Tables")]
        public List<GroupCollectionMetaDataTable> Tables { get; set; } = new List<GroupCollectionMetaDataTable>();

        [XmlElement("Groups")]
        public List<GroupCollectionMetaDataGroup> Groups { get; set; } = new List<GroupCollectionMetaDataGroup>();
    }
}
