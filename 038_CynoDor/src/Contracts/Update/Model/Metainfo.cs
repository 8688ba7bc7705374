/*
 * Reads and writes update metadata as XML files. DeserializeFromXml opens an existing file and
 * returns a Metainfo, and Serialize creates or overwrites a file from one. Both share a lazily
 * built XmlSerializer cached in a static field, so it is constructed on first use by either method
 * and reused afterwards. The properties carry the source and target versions, the application
 * name, message texts, a reactivation flag and a list of files to delete.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

using Microsoft.VisualBasic;

namespace CynoDor.Contracts.Update.Model
{
    public class Metainfo
    {
        private string _SourceVersion;
        private string _TargetVersion;
        private string _AppName;
        private string _MessageTip;
        private string _NotInstallingMessage;
        private bool _ReactivateHint;
        private List<string> _FilesToDelete;
        /// <summary>
        /// Shared by both static methods and filled in by whichever of them runs first.
        /// </summary>
        private static XmlSerializer _serializer;
        public Metainfo()
        {
            // The list must exist from construction because FilesToDelete has only a getter;
            // XmlSerializer fills a get-only collection by adding items to the instance the getter
            // returns.
            _FilesToDelete = new List<string>();
        }

        public static Metainfo DeserializeFromXml(string filename)
        {
            FileStream fstr = null;
            try
            {
                // FileMode.Open throws if the file does not exist; the finally block still runs
                // and skips Close because fstr is still null.
                fstr = new FileStream(filename, FileMode.Open, FileAccess.Read);

                XmlSerializer ser = _serializer ?? (_serializer = new XmlSerializer(typeof(Metainfo), typeof(Metainfo).GetNestedTypes()));
                return (Metainfo)ser.Deserialize(fstr);
            }
            finally
            {
                if (!(fstr == null))
                {
                    fstr.Close();
                }
            }
        }

        public static void Serialize(string filename, Metainfo info)
        {
            FileStream fstr = null;
            try
            {
                // FileMode.Create truncates an existing file before writing, so an exception
                // during serialization can leave a partly written or empty file behind.
                fstr = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer ser = _serializer ?? (_serializer = new XmlSerializer(typeof(Metainfo), typeof(Metainfo).GetNestedTypes()));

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

        public string SourceVersion
        {
            get
            {
                return _SourceVersion;
            }

            set
            {
                _SourceVersion = value;
            }
        }

        public string TargetVersion
        {
            get
            {
                return _TargetVersion;
            }

            set
            {
                _TargetVersion = value;
            }
        }

        public string AppName
        {
            get
            {
                return _AppName;
            }

            set
            {
                _AppName = value;
            }
        }

        public string MessageTip
        {
            get
            {
                return _MessageTip;
            }

            set
            {
                _MessageTip = value;
            }
        }

        public string NotInstallingMessage
        {
            get
            {
                return _NotInstallingMessage;
            }

            set
            {
                _NotInstallingMessage = value;
            }
        }

        public bool ReactivateHint
        {
            get
            {
                return _ReactivateHint;
            }

            set
            {
                _ReactivateHint = value;
            }
        }

        /// <summary>
        /// Each entry is written as a File element nested inside the FilesToDelete element.
        /// </summary>
        [XmlArrayItem("File")]
        public List<string> FilesToDelete
        {
            get
            {
                return _FilesToDelete;
            }
        }
    }
}
