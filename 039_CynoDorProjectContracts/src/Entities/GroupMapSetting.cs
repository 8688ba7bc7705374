/*
 * Holds one user's map size and map settings strings, written as attributes of a Setting element
 * and keyed by UserId.
 */
using System;
using System.Xml.Serialization;

namespace CynoDor.Project.Contracts.Entities
{
    [XmlRoot("Setting")]
    public class GroupMapSetting
    {
        [XmlAttribute("MapSize")]
        public string MapSize { get; set; }

        [XmlAttribute("MapSettings")]
        public string MapSettings { get; set; }

        [XmlAttribute("UserId")]
        public Guid UserId { get; set; }
    }
}
