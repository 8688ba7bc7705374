/*
 * Holds one per-user settings override that XmlSerializer maps to a Setting element, with
 * attributes for the user id and name, the application and configuration file names, and a
 * description.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.ComponentModel;
using Globals = CynoDor.Project.Contracts.Globals;

namespace CynoDor.Project.Contracts.Entities
{
    [XmlRoot(ElementName = "Setting")]
    public class GroupUserSetting
    {
        [XmlAttribute("UserID")]
        public Guid UserId { get; set; }
        [XmlAttribute("UserName")]
        public string UserName { get; set; }
        [XmlAttribute("Application")]
        public string ApplicationFileName { get; set; }
        [XmlAttribute("Configuration")]
        public string ConfigFileName { get; set; }
        [XmlAttribute("Description")]
        public string Description { get; set; }
    }
}
