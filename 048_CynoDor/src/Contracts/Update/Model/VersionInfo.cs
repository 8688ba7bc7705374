/*
 * Stores a version string and a type as XML, read and written with XmlSerializer under the root
 * element Versioninfo. DeserializeFromXml opens an existing file read-only, and Serialize creates
 * or overwrites one. Both close the stream in a finally block, so the file is released even when
 * serialization throws, and the exception still reaches the caller.
 */
using System;
using System.IO;
using Microsoft.VisualBasic.CompilerServices;
using System.Xml.Serialization;

namespace CynoDor.Contracts.Update.Model
{
    /// <summary>
    /// XML element names are case-sensitive, so files must use exactly this root name.
    /// </summary>
    [XmlRoot("Versioninfo")]
    public class VersionInfo
    {
        string _Version;
        string _Type;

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
            FileStream fs = null;
            VersionInfo info;
            try
            {
                // FileMode.Open throws FileNotFoundException when the file does not exist. Nothing
                // is created in that case.
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer serializer = new XmlSerializer(typeof(VersionInfo));
                info = (VersionInfo)serializer.Deserialize(fs);
            }
            finally
            {
                if (!(fs == null))
                    fs.Close();
            }
            return info;
        }

        public static void Serialize(string filename, VersionInfo info)
        {
            FileStream fs = null;
            try
            {
                // FileMode.Create truncates an existing file, so its previous contents are
                // replaced entirely.
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer serializer = new XmlSerializer(typeof(VersionInfo));
                serializer.Serialize(fs, info);
                fs.Flush();
            }
            finally
            {
                if (!(fs == null))
                    fs.Close();
            }
        }
    }
}
