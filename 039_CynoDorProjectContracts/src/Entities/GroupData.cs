/*
 * Maps a MapStyle XML document whose Table elements carry Name, Group and Sort attributes and hold
 * a style string as text. One cached XmlSerializer handles both directions. Serialization failures
 * are written to the protocol and give null. Input that is empty or does not begin with '<' gives
 * an empty style list without parsing.
 */
using System;
using System.Collections.Generic;
using System.Windows.Annotations;
using System.Xml.Serialization;
using System.IO;
using System.Xml;

namespace CynoDor.Project.Contracts.Entities
{
    [XmlRoot("Table")]
    public class MapStyleTableData
    {
        [XmlAttribute("Name")]
        public string Name { get; set; }

        [XmlAttribute("Group")]
        public string Group { get; set; }

        [XmlAttribute("Sort")]
        public string Sort { get; set; }

        /// <summary>
        /// XmlText stores the style as the element's text content instead of as an attribute.
        /// </summary>
        [XmlText]
        public string Style { get; set; }        
    }

    [XmlRoot("MapStyle")]
    public class MapStyleData
    {
        [XmlElement("Table")]
        public List<MapStyleTableData> TableStyleDatas { get; set; }

        private static XmlSerializer _serializer;

        /// <summary>
        /// The serializer is built on the first call and the same instance is returned on every
        /// later call.
        /// </summary>
        private static XmlSerializer GetSerializer()
        {
            return _serializer ?? (_serializer = new XmlSerializer(typeof(MapStyleData), typeof(MapStyleData).GetNestedTypes()));
        }

        public string Serialize()
        {
            using (var textWriter = new StringWriter())
            {
                try
                {
                    var serializer = GetSerializer();
                    serializer.Serialize(textWriter, this);
                    return textWriter.ToString();
                }
                catch (Exception ex)
                {  
                    // The exception is logged and swallowed, so control falls through to return
                    // null and callers must expect a null string.
                    Globals.Info.Protocol.Write(ex);
                }
            }

            return null;
        }
        
        public static MapStyleData Deserialize(string xmlstring)
        {
            MapStyleData res = null;
          
            // For example, null, "" or "abc" each return an object with an empty, non-null list. "
            // <MapStyle>" with a leading space also takes this path, because StartsWith tests the
            // very first character.
            if (string.IsNullOrEmpty(xmlstring) || !xmlstring.StartsWith("<"))
            {
                return new MapStyleData
                {
                    TableStyleDatas = new List<MapStyleTableData>()
                };
            }

            using (var textReader = new StringReader(xmlstring))
            {
                // A null XmlResolver keeps the reader from resolving external entities or DTD
                // references.
                using (var textReaderXmlTextReader = new XmlTextReader(textReader) { XmlResolver = null })
                {
                    try
                    {
                        var serializer = GetSerializer();
                        res = (MapStyleData)serializer.Deserialize(textReaderXmlTextReader);
                    }
                    catch (Exception ex)
                    {  
                        // On a parse failure res stays null, so unlike the empty-input case the
                        // caller gets null and not an empty list.
                        Globals.Info.Protocol.Write(ex);
                    }
                }
            }

            return res;
        }
    }
}
