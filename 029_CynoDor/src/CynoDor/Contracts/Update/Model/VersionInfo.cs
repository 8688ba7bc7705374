/*
 * Holds a version string and a type string in serializable form, read from and written to files
 * with XmlSerializer. The stream is closed in finally on every path, and writing replaces any
 * existing file.
 */
using System.Xml.Serialization;
using System.IO;

namespace CynoDor.Contracts.Update.Model
{
    /// <summary>
    /// The root element is spelled Versioninfo, and element names are case-sensitive, so a file
    /// whose root is VersionInfo fails to deserialize with InvalidOperationException.
    /// </summary>
    [XmlRoot("Versioninfo")]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class VersionInfo
    {
        private string _Version;
        private string _Type;

        public VersionInfo()
        {
        }

        public string Version
        {
            get { return _Version; }
            set { _Version = value; }
        }

        public string Type
        {
            get { return _Type; }
            set { _Type = value; }
        }

        public static VersionInfo DeserializeFromXml(string filename)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                return (VersionInfo)new XmlSerializer(typeof(VersionInfo)).Deserialize(stream);
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }

        /// <summary>
        /// FileMode.Create truncates an existing file, so a failed Serialize can leave it empty or
        /// partly written.
        /// </summary>
        public static void Serialize(string filename, VersionInfo info)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                new XmlSerializer(typeof(VersionInfo)).Serialize(stream, info);
                stream.Flush();
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
    }
}
