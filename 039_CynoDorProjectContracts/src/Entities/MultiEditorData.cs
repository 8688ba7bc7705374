using System;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using Globals = CynoDor.Project.Contracts.Globals;

namespace CynoDor.Project.Contracts.Entities
{
    /// <summary>
    /// Element names here are the stored XML format; renaming one makes existing saved layouts lose
    /// that value on load.
    /// </summary>
    [XmlRoot("MultiEditor")]
    public class MultiEditorData
    {
        [XmlElement("LabelWidth")]
        public int LabelWidth { get; set; }

        [XmlElement("FieldWidth")]
        public int FieldWidth { get; set; }
        /// <summary>
        /// Gets/Sets the minimum zoom value to be used to perform 'Fit to page' commands.
        /// </summary>
        [XmlElement("MinZoom")]
        public int MinZoom { get; set; }
        /// <summary>
        /// Gibt die Anzahl Spalten zurück die in der Maske angezeigt werden.
        /// </summary>
        [XmlElement("ColumnCount")]
        public int ColumnCount { get; set; }
        /// <summary>
        /// Wenn ColumnHeightAutomatic gesetzt ist werden die Spalten auf die Höhe der Maske gezogen ansonsten sind die Spalten immer 22 Pixel groß.
        /// </summary>
        [XmlElement("ColumnHeightAutomatic")]
        public bool ColumnHeightAutomatic { get; set; }
        /// <summary>
        /// Der Karteityp legt fest welche Felder für die Karteikarte verwendet  werden.
        /// </summary>
        [XmlElement("KarteiTyp")]
        public int KarteiTyp { get; set; } = 1;
        /// <summary>
        /// Reads settings stored by Serialize; a missing element keeps its property default, so old
        /// XML without KarteiTyp still gets 1.
        /// </summary>
        public static MultiEditorData Deserialize(string xmlstring)
        {
            MultiEditorData result = null;
            // Input that is empty or does not start with '<' is treated as "no settings yet" and
            // yields defaults (KarteiTyp 1, all other numbers 0), never null.
            if (string.IsNullOrEmpty(xmlstring) || !xmlstring.StartsWith("<"))
            {
                return new MultiEditorData();
            }
            using (StringReader sr = new StringReader(xmlstring))
            using (XmlTextReader xmlReader = new XmlTextReader(sr))
            {
                // DTDs are refused and no resolver is set, so the stored text cannot pull in
                // external entities or files while being read.
                xmlReader.DtdProcessing = DtdProcessing.Prohibit;
                xmlReader.XmlResolver = null;
                try
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(MultiEditorData));
                    result = (MultiEditorData)serializer.Deserialize(xmlReader);
                }
                catch (Exception e)
                {
                    Globals.Info.Protocol.Write(e);
                }
            }
            
            // Null when the XML is malformed or does not match this type; callers must handle null
            // separately from the defaults returned for empty input.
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
                    XmlSerializer serializer = new XmlSerializer(typeof(MultiEditorData));
                    serializer.Serialize(txtWriter, this);
                    return txtWriter.ToString();
                }
                catch (Exception e)
                {
                    Globals.Info.Protocol.Write(e);
                }
            }
            
            // Reached only when serialization threw; the exception has already been logged, so
            // callers get null rather than an exception.
            return null;
        }
    }
}
