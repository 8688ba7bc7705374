/*
 * Root of the ribbon XML, holding tabs, groups, controls, dialogs, data and resources. Load and
 * Save move it between a file and XmlSerializer, and GetDefaultRibbon hands it to the
 * Serializer.Ribbon constructor.
 */
using CynoDor.Gis.MapInfo64.Serializer;
using System.IO;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.SerializerV1
{
    [XmlRoot]
    public class Ribbon
    {
        private List<Tab> _tabs;

        private List<Group> _Groups;

        public List<Tab> Tabs 
        {
            get
            {
                return _tabs;
            }
            set
            {
                _tabs = value;
            }
        }

        public List<Group> Groups
        {
            get
            {
                return _Groups;
            }
            set
            {
                _Groups = value;
            }
        }

        /// <summary>
        /// These lists and objects are serialized as child elements named after their properties.
        /// </summary>
        public List<Control> Controls { get; set; }

        public BackStageOptionTab BackStageOptionTab { get; set; }
        public ApplicationInfo ApplicationInfo { get; set; }
        public List<Data> Datas { get; set; }
        public List<Dialog> Dialogs { get; set; }
        public List<Resource> Resources { get; set; }

        public string RuntimeMapInfo { get; set; }

        /// <summary>
        /// A null or empty file name does nothing; an existing file is overwritten.
        /// </summary>
        public void Save(string fName, string defaultNamespace=null)
        {
            if (!string.IsNullOrEmpty(fName))
                System.IO.File.WriteAllText(fName, this.Serialize(defaultNamespace));
        }

        private string Serialize(string defaultNamespace)
        {
            using (var stringWriter = new StringWriter())
            {
                var serializer = new XmlSerializer(typeof(Ribbon), defaultNamespace);
                serializer.Serialize(stringWriter, this);
                return stringWriter.ToString();
            }
        }

        /// <summary>
        /// A missing file yields a new Ribbon whose lists are all null, and an empty file yields
        /// null. Otherwise the file's XML is deserialized.
        /// </summary>
        public static Ribbon Load(string fName, string defaultNamespace = null)
        {
            if (System.IO.File.Exists(fName))
                return Ribbon.Deserialize(System.IO.File.ReadAllText(fName), defaultNamespace);
            else
                return new Ribbon();
        }

        private static Ribbon Deserialize(string xmlString, string defaultNamespace)
        {
            if (!string.IsNullOrEmpty(xmlString))
            {
                // XmlResolver is null, so the reader does not resolve external resources named in
                // the XML.
                using (var stringReader = new System.IO.StringReader(xmlString))
                using (var xmlReader = new System.Xml.XmlTextReader(stringReader) { XmlResolver = null })
                {
                    // defaultNamespace must match the one used when saving. Otherwise the root
                    // element is not recognized and Deserialize throws InvalidOperationException.
                    var serializer = new XmlSerializer(typeof(Ribbon), defaultNamespace);
                    return (Ribbon)serializer.Deserialize(xmlReader);
                }
            }
            return null;
        }

        public Serializer.Ribbon GetDefaultRibbon()
        {
            return new Serializer.Ribbon(this);
        }
    }
}
