/*
 * Describes one update step in serializable form: source and target versions, application name,
 * two messages, a reactivation flag and a list of files to delete. The static DeserializeFromXml
 * and Serialize methods read and write it with XmlSerializer on a file stream. The finally block
 * closes that stream even when serialization throws.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;

namespace CynoDor.Contracts.Update.Model
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Metainfo
    {
        private string _SourceVersion;
        private string _TargetVersion;
        private string _AppName;
        private string _MessageTip;
        private string _NotInstallingMessage;
        private bool _ReactivateHint;
        /// <summary>
        /// Created in the constructor and exposed without a setter. XmlSerializer fills a get-only
        /// list like this by adding to the existing instance, so the list is not null after
        /// construction.
        /// </summary>
        private List<string> _FilesToDelete;

        public Metainfo()
        {
            _FilesToDelete = new List<string>();
        }

        public string SourceVersion
        {
            get { return _SourceVersion; }
            set { _SourceVersion = value; }
        }

        public string TargetVersion
        {
            get { return _TargetVersion; }
            set { _TargetVersion = value; }
        }

        public string AppName
        {
            get { return _AppName; }
            set { _AppName = value; }
        }

        public string MessageTip
        {
            get { return _MessageTip; }
            set { _MessageTip = value; }
        }

        public string NotInstallingMessage
        {
            get { return _NotInstallingMessage; }
            set { _NotInstallingMessage = value; }
        }

        public bool ReactivateHint
        {
            get { return _ReactivateHint; }
            set { _ReactivateHint = value; }
        }

        /// <summary>
        /// Each path is written as a File element inside the FilesToDelete element.
        /// </summary>
        [XmlArrayItem("File")]
        public List<string> FilesToDelete
        {
            get { return _FilesToDelete; }
        }

        public static Metainfo DeserializeFromXml(string filename)
        {
            FileStream stream = null;
            try
            {
                // If the file does not exist, FileNotFoundException is thrown before stream is
                // assigned, so the finally block skips Close.
                stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                return (Metainfo)new XmlSerializer(typeof(Metainfo)).Deserialize(stream);
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }

        public static void Serialize(string filename, Metainfo info)
        {
            FileStream stream = null;
            try
            {
                // FileMode.Create replaces an existing file, truncating it first.
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                new XmlSerializer(typeof(Metainfo)).Serialize(stream, info);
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
