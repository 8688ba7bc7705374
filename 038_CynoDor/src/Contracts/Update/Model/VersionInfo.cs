/*
 * Loads and saves a small version record, holding Version and Type strings, as XML. It follows the
 * same open-to-read and create-to-write pattern, with a lazily cached static XmlSerializer, as the
 * update metadata type. The root element is named Versioninfo rather than after the class, so
 * files must use that exact element name.
 */
using System;
using System.IO;
using System.Xml.Serialization;

using Microsoft.VisualBasic;

namespace CynoDor.Contracts.Update.Model
{
    [XmlRoot("Versioninfo")]
    public class VersionInfo
    {
        private string _Version;
        private string _Type;
        private static XmlSerializer _serializer;
        public VersionInfo()
        {
        }

        public static VersionInfo DeserializeFromXml(string filename)
        {
            FileStream fstr = null;
            try
            {
                fstr = new FileStream(filename, FileMode.Open, FileAccess.Read);

                XmlSerializer ser = _serializer ?? (_serializer = new XmlSerializer(typeof(VersionInfo), typeof(VersionInfo).GetNestedTypes()));
                return (VersionInfo)ser.Deserialize(fstr);
            }
            finally
            {
                if (!(fstr == null))
                {
                    fstr.Close();
                }
            }
        }

        public static void Serialize(string filename, VersionInfo info)
        {
            FileStream fstr = null;
            try
            {
                // Overwrites any existing file; Flush runs before the finally block closes the
                // stream.
                fstr = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer ser = _serializer ?? (_serializer = new XmlSerializer(typeof(VersionInfo), typeof(VersionInfo).GetNestedTypes()));

                ser.Serialize(fstr, info);
                fstr.Flush();
            }
            finally
            {
                if (!(fstr == null))
                {
                    fstr.Close();
                }
            }
        }

        public string Version
        {
            get
            {
                return _Version;
            }

            set
            {
                _Version = value;
            }
        }

        public string Type
        {
            get
            {
                return _Type;
            }

            set
            {
                _Type = value;
            }
        }
    }
}
