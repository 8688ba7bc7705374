/*
 * Serialized description of a ribbon group: scalar settings are XML attributes, while Controls and
 * ParentControlName become child elements.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.SerializerV1
{
    [XmlRoot]
    public class Group
    {
        /// <summary>
        /// GroupId and RibbonTabID are not serialized, so after loading they hold Guid.Empty until
        /// set in code.
        /// </summary>
        [XmlIgnore]
        public Guid GroupId { get; set; }

        [XmlIgnore]
        public Guid RibbonTabID { get; set; }

        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string Caption { get; set; }

        [XmlAttribute]
        public int Index { get; set; }

        [XmlAttribute]
        public string KeyTip { get; set; }
        
        [XmlAttribute]
        public string SmallIconName { get; set; }

        [XmlAttribute]
        public string LargeIconName { get; set; }

        [XmlAttribute]
        public string IconDLL { get; set; }

        [XmlAttribute]
        public string ToolTipDescription { get; set; }

        [XmlAttribute]
        public string ToolTipText { get; set; }

        [XmlAttribute]
        public string ToolTipDisabledText { get; set; }

        [XmlAttribute]
        public string Application { get; set; }

        /// <summary>
        /// This property is get-only, and XmlSerializer handles only read/write properties. Visible
        /// is therefore neither written nor read, and it is always true.
        /// </summary>
        [XmlAttribute]
        public bool Visible => true;
         
        [XmlAttribute]
        public bool IsLarge { get; set; }

        public List<Control> Controls { get; set; }

        public string ParentControlName { get; set; }
    }
}
