/*
 * Three data classes: ComponentConfig holds one component's settings plus two derived values,
 * while Metainfo and VersionInfo are read from and written to XML files. Metainfo and VersionInfo
 * each keep a static XmlSerializer of their own. It is created on the first Serialize or
 * DeserializeFromXml call of that class and reused by every later call in either direction. Every
 * file method opens its own FileStream and closes it in a finally block, so the file is released
 * even when serialization throws.
 */
using CynoDor.Extensions;
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using Microsoft.VisualBasic;
using System.IO;

namespace CynoDor.Contracts.Update.Model
{
    #region Nested ComponentConfig
    /// <summary>
    /// Mutable holder with no validation; every property is a plain field wrapper except
    /// IsInstallable and GetDbVersionKey, which derive values from the stored fields.
    /// </summary>
    public class ComponentConfig
    {
        public ComponentConfig()
        {
        }

        #region fields

        private string _AppName;
        private string _Name;
        private string _Folder;
        private string _VersionSource;
        private string _DownloadFolder;
        private string _NotInstallingMessage;
        private string _HyperlinkUrl;
        private string _HyperlinkDescription;
        private bool _IsClientSpecific;
        private string _Title;
        private string _IconSource;
        private string _DbVersionPrefix;
        private bool _UseNoMetaInfo;
        private bool _UseNoFileFolder;
        #endregion

        public string AppName
        {
            get { return _AppName; }
            set { _AppName = value; }
        }

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        public string Folder
        {
            get { return _Folder; }
            set { _Folder = value; }
        }

        public string VersionSource
        {
            get { return _VersionSource; }
            set { _VersionSource = value; }
        }

        public string DownloadFolder
        {
            get { return _DownloadFolder; }
            set { _DownloadFolder = value; }
        }


        public string NotInstallingMessage
        {
            get { return _NotInstallingMessage; }
            set { _NotInstallingMessage = value; }
        }

        public string HyperlinkUrl
        {
            get { return _HyperlinkUrl; }
            set { _HyperlinkUrl = value; }
        }
        
        public string HyperlinkDescription
        {
            get { return _HyperlinkDescription; }
            set { _HyperlinkDescription = value; }
        }
        
        public bool IsClientSpecific
        {
            get { return _IsClientSpecific; }
            set { _IsClientSpecific = value; }
        }

        public string Title
        {
            get { return _Title; }
            set { _Title = value; }
        }

        public string IconSource
        {
            get { return _IconSource; }
            set { _IconSource = value; }
        }

        public string DbVersionPrefix
        {
            get { return _DbVersionPrefix; }
            set { _DbVersionPrefix = value; }
        }

        public bool UseNoMetaInfo
        {
            get { return _UseNoMetaInfo; }
            set { _UseNoMetaInfo = value; }
        }

        public bool UseNoFileFolder
        {
            get { return _UseNoFileFolder; }
            set { _UseNoFileFolder = value; }
        }

        /// <summary>
        /// True only when NotInstallingMessage is null or ""; any text, even a single blank, makes
        /// the component count as not installable.
        /// </summary>
        public bool IsInstallable
        {
            get
            {
                return string.IsNullOrEmpty(NotInstallingMessage);
            }
        }

        /// <summary>
        /// Joins prefix, one space and version: prefix "DB" with "2.1" gives "DB 2.1"; a null
        /// prefix gives " 2.1", because string concatenation treats null as empty.
        /// </summary>
        public string GetDbVersionKey(string version)
        {
            return DbVersionPrefix + " " + version;
        }

    }
    #endregion

    #region Nested Metainfo

    public class Metainfo
    {
        #region fields

            private string _SourceVersion;
            private string _TargetVersion;
            private string _AppName;
            private string _MessageTip;
            private string _NotInstallingMessage;
            private bool _ReactivateHint;
            private List<string> _FilesToDelete;
            /// <summary>
            /// Static, so one instance serves all Metainfo reads and writes in the process once
            /// either method has created it.
            /// </summary>
            private static XmlSerializer _serializer;
            #endregion

            public static Metainfo DeserializeFromXml(string filename)
            {

                FileStream fsSchema = null;
                try
                {
                    // FileMode.Open throws when the file does not exist; fsSchema then stays null,
                    // and the finally block skips Close.
                    fsSchema = new FileStream(filename, FileMode.Open, FileAccess.Read);
                    // The ?? with assignment builds the serializer only when the cache is empty
                    // and stores it for later calls; deserialization errors propagate after the
                    // finally block has closed the stream.
                    var serializer = _serializer ?? (_serializer = new XmlSerializer(typeof(Metainfo), typeof(Metainfo).GetNestedTypes()));
                    return serializer.Deserialize(fsSchema) as Metainfo;
                }
                finally
                {
                    // Needed because the FileStream constructor may throw before fsSchema is
                    // assigned.
                    if (!ReferenceEquals(fsSchema, null))
                        fsSchema.Close();
                }
            }

        public Metainfo()
        {
            // FilesToDelete has no setter, so XmlSerializer fills this existing list by adding to
            // it; without this line the getter would return null and neither serializing nor
            // deserializing could use it.
            _FilesToDelete = new List<string>();

        }

        public static void Serialize(string filename, Metainfo info)
        {
            FileStream fsSchema = null;
            try
            {
                // FileMode.Create overwrites an existing file from the start, so nothing of its
                // earlier content remains.
                fsSchema = new FileStream(filename, FileMode.Create, FileAccess.Write);
                // Shares the same cached serializer as DeserializeFromXml, so whichever method
                // runs first creates it.
                var serializer = _serializer ?? (_serializer = new XmlSerializer(typeof(Metainfo), typeof(Metainfo).GetNestedTypes()));
                serializer.Serialize(fsSchema, info);
                fsSchema.Flush();
            }
            finally
            {
                if (!ReferenceEquals(fsSchema, null))
                    fsSchema.Close();
            }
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
        /// Each string is written as a "File" element inside the list's wrapper element, and read
        /// back from those elements.
        /// </summary>
        [XmlArrayItem("File")]
        public List<string> FilesToDelete
        {
            get { return _FilesToDelete; }
        }
    }
    #endregion

    #region Nested VersionInfo

    /// <summary>
    /// The XML root element is "Versioninfo" with a lowercase i; XML names are case sensitive, so
    /// files must use exactly this spelling.
    /// </summary>
    [XmlRoot("Versioninfo")]
    public class VersionInfo
    {

        public VersionInfo()
        {
        }

        #region fields

        private string _Version;
            private string _Type;
            /// <summary>
            /// Separate from Metainfo's cache; it holds a serializer for VersionInfo only.
            /// </summary>
            private static XmlSerializer _serializer;
            #endregion

        public static VersionInfo DeserializeFromXml(string filename)
        {
            FileStream fsSchema = null;
            try
            {
                fsSchema = new FileStream(filename, FileMode.Open, FileAccess.Read);
                // Created on first use and kept, as in Metainfo; a missing file makes the
                // FileStream constructor throw before any serializer work happens.
                var serializer = _serializer ?? (_serializer = new XmlSerializer(typeof(VersionInfo), typeof(VersionInfo).GetNestedTypes()));
                return serializer.Deserialize(fsSchema) as VersionInfo;
            }
            finally
            {
                if (!ReferenceEquals(fsSchema, null))
                    fsSchema.Close();
            }
            
        }
        public static void Serialize(string filename, VersionInfo info)
        {
            FileStream fsSchema = null;
            try
            {
                // Replaces any existing file; Flush pushes the buffered XML out before the finally
                // block closes the stream.
                fsSchema = new FileStream(filename, FileMode.Create, FileAccess.Write);
                var serializer = _serializer ?? (_serializer = new XmlSerializer(typeof(VersionInfo), typeof(VersionInfo).GetNestedTypes()));
                serializer.Serialize(fsSchema, info);
                fsSchema.Flush();
            }
            finally
            {
                if (!ReferenceEquals(fsSchema, null))
                    fsSchema.Close();
            }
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
    }
    #endregion

}
