/*
 * Converts a list of per-user setting overrides to and from XML text with XmlSerializer.
 * Deserialize returns an empty object for blank or non-XML input and null when parsing fails.
 * Serialize returns null when it fails. Both methods log exceptions rather than throw them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using Globals = CynoDor.Project.Contracts.Globals;

namespace CynoDor.Project.Contracts.Entities
{
    [XmlRoot(ElementName = "OverridesGroupSetting")]
    public class GroupUserSettings
    {
        /// <summary>
        /// Each repeated Setting child element, with no wrapping element, becomes one list entry.
        /// </summary>
        [XmlElement(ElementName = "Setting")]
        public List<GroupUserSetting> Settings { get; set; }

        public static GroupUserSettings Deserialize(string xmlstring)
        {
            GroupUserSettings result = null;
            // This is only a cheap check: input such as "abc" returns a new object whose Settings
            // list is null, and no parse is attempted.
            if (string.IsNullOrEmpty(xmlstring) || !xmlstring.StartsWith("<"))
            {
                return new GroupUserSettings();
            }
            using (StringReader sr = new StringReader(xmlstring))
            using (XmlTextReader xmlReader = new XmlTextReader(sr))
            {
                // The reader rejects DTDs and resolves no external resources before deserializing.
                xmlReader.DtdProcessing = DtdProcessing.Prohibit;
                xmlReader.XmlResolver = null;
                try
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(GroupUserSettings));
                    result = (GroupUserSettings)serializer.Deserialize(xmlReader);
                }
                catch (Exception e)
                {
                    // The exception is logged and not rethrown, so result stays null, unlike the
                    // empty object returned for blank input.
                    Globals.Info.Protocol.Write(e);
                }
            }

            return result;
        }
        /// <summary>
        /// Serialize the object to a string using XmlSerializer
        /// </summary>
        public string Serialize()
        {
            using (StringWriter txtWriter = new StringWriter())
            {
                try
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(GroupUserSettings));
                    serializer.Serialize(txtWriter, this);
                    return txtWriter.ToString();
                }
                catch (Exception e)
                {
                    Globals.Info.Protocol.Write(e);
                }
            }

            return null;
        }
    }
}
