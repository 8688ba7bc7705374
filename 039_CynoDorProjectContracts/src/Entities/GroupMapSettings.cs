/*
 * Wraps a list of per-user map settings under a MapSetting root and serializes it through the
 * shared Helpers string routines.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace CynoDor.Project.Contracts.Entities
{
    [XmlRoot("MapSetting")]
    public class GroupMapSettings
    {
        public static GroupMapSettings Deserialize(string xmlstring)
        {
            return Helpers.DeserializeFromString<GroupMapSettings>(PrepareXmlString(xmlstring), false);
        }

        public string Serialize()
        {
            return Helpers.SerializeToString<GroupMapSettings>(this, false);
        }

        private static string PrepareXmlString(string xmlstring)
        {
            // Only the literal "<UserID>" opening tag is rewritten; a closing "</UserID>" or an
            // attribute spelled UserID stays unchanged. Null passes through.
            return xmlstring?.Replace("<UserID>", "<UserId>");
        }

        [XmlElement("Setting")]
        public List<GroupMapSetting> Settings { get; set; } = new List<GroupMapSetting>();
    }
}
