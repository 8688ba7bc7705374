/*
 * Serialized description of a ribbon tab with its attributes and a nested Groups list; TabId is
 * not serialized.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.SerializerV1
{
    [XmlRoot]
    public class Tab
    {
        [XmlIgnore]
        public Guid TabId { get; set; }

        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string Caption { get; set; }

        [XmlAttribute]
        public int Index { get; set; }

        [XmlAttribute]
        public string KeyTip { get; set; }

        [XmlAttribute]
        public string ToolTipDescription { get; set; }

        [XmlAttribute]
        public string ToolTipText { get; set; }

        [XmlAttribute]
        public string ToolTipDisabledText { get; set; }

        [XmlAttribute]
        public string Application { get; set; }

        /// <summary>
        /// This property is get-only, so XmlSerializer neither writes nor reads it, and Visible is
        /// always true.
        /// </summary>
        public bool Visible => true;

        public List<Group> Groups { get; set; }

        /// <summary>
        /// Stored as an attribute; when the attribute is absent, it defaults to false.
        /// </summary>
        [XmlAttribute]
        public bool IsContextual { get; set; }
    }
}
