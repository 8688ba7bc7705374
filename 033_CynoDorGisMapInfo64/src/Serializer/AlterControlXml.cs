/*
 * An XML-serializable description of a user interface control and where it is placed: its names,
 * caption, parent tab, group and control, the command it calls, and its state and requirement
 * flags. Deserialize reads one instance from an XML string. Enum flags are held in nullable
 * fields, so a getter reports None when nothing was set while HasRequirements can still tell
 * whether a requirement attribute was given. Derived unique names combine an application prefix
 * with a name and are left out of the XML.
 */
using CynoDor.Gis.MapInfo64.Error;
using System;
using System.ComponentModel;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using main = CynoDor.Gis.MapInfo64.Serializer;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    public class AlterControlXml
    {
        public AlterControlXml()
        {
            // Resets every requirement field to null so a new instance reports no requirements;
            // Selected, Visible and Enabled are set to None explicitly.
            Calling                = null;
            Selected               = main.Control.BoolEnum.None;
            Visible                = main.Control.BoolEnum.None;
            Enabled                = main.Control.BoolEnum.None;
            _requiresSelection     = null;
            _requiresWritable      = null;
            _requiresEditableLayer = null;
            _requiresMappable      = null;
            RequiresTable          = null;
            _requiresFrontWindow   = null;
        }

        public static AlterControlXml Deserialize(string xmlString)
        {
            try
            {
                // A null or empty string skips parsing and returns null.
                if (!String.IsNullOrEmpty(xmlString))
                {
                    using (StringReader sr = new StringReader(xmlString))
                    {
                        using (XmlTextReader rd = new XmlTextReader(sr))
                        {
                            // With no resolver, the reader does not fetch external resources such
                            // as DTDs that the document refers to.
                            rd.XmlResolver = null;
                            var xsr = new XmlSerializer(typeof(AlterControlXml));
                            return (AlterControlXml)xsr.Deserialize(rd);
                        }
                    }
                }
            }
            catch (Exception xEx)
            {
                // Every parse failure surfaces as one Exception with the message "invalid format"
                // and the original error as its InnerException.
                throw new Exception("invalid format", xEx);
            }

            return null;
        }

        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string Caption { get; set; }

        [XmlAttribute] public string Tooltip { get; set; }

        [XmlAttribute] public string Index { get; set; }

        [XmlAttribute] public string Type { get; set; }

        /// <summary>
        /// When the XML omits these attributes, the defaults place a control in group HomeFile on
        /// tab TabHome of application MapInfo.
        /// </summary>
        [XmlAttribute] public string ParentTab { get; set; } = @"TabHome";

        [XmlAttribute] public string ParentTabApplication { get; set; } = @"MapInfo";

        [XmlAttribute] public string ParentType { get; set; } = @"RibbonGroup";

        [XmlAttribute] public string ParentGroup { get; set; } = @"HomeFile";

        [XmlAttribute] public string ParentGroupApplication { get; set; } = @"MapInfo";

        /// <summary>
        /// The MapInfo application uses the bare tab name, while any other application is put in
        /// front of it: ParentTabApplication "Foo" with ParentTab "Data" gives "FooData".
        /// XmlSerializer ignores this because it is computed.
        /// </summary>
        [XmlIgnore]
        public string ParentTabUniqueName => this.ParentTabApplication == "MapInfo" ? (this.ParentTab ?? "") : (this.ParentTabApplication + this.ParentTab);

        [XmlIgnore]
        public string ParentGroupUniqueName => ParentGroupApplication == "MapInfo" ? (ParentGroup ?? "") : (ParentGroupApplication + ParentGroup);

        [XmlAttribute] public string ParentControl { get; set; }

        [XmlIgnore]
        public string ParentControlUniqueName => ParentControlApplication == "MapInfo" ? (ParentControl ?? "") : (ParentControlApplication + ParentControl);

        /// <summary>
        /// Application has no default, so when it is null the comparison fails and null plus Name
        /// yields just Name, or an empty string if Name is null too.
        /// </summary>
        [XmlIgnore]
        public string UniqueName => Application == "MapInfo" ? (Name ?? "") : (Application + Name);

        [XmlAttribute]
        public string Application { get; set; }

        [XmlAttribute]
        public string KeyTip { get; set; }

        /// <summary>
        /// DefaultValue(null) makes XmlSerializer omit the attribute when the value is null.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(null)]
        public string Calling { get; set; }

        [XmlAttribute]
        [DefaultValue(null)]
        public string CallingParameters { get; set; }

        [XmlAttribute]
        [DefaultValue(null)]
        public string Text { get; set; }

        [XmlAttribute]
        [DefaultValue(null)]
        public string Cursor { get; set; }

        [XmlAttribute]
        [DefaultValue(null)]
        public string DrawMode { get; set; }

        [XmlAttribute]
        [DefaultValue(null)]
        public string CommandId { get; set; }

        /// <summary>
        /// The nullable backing fields separate "never set" from an explicit None; a deserialized
        /// attribute sets its field even when the value is None.
        /// </summary>
        private main.Control.BoolEnum? _selected;

        [XmlAttribute]
        public main.Control.BoolEnum Selected
        {
            get { return _selected ?? main.Control.BoolEnum.None; }
            set { _selected = value; }
        }

        private main.Control.BoolEnum? _enabled;

        [XmlAttribute]
        public main.Control.BoolEnum Enabled
        {
            get { return _enabled ?? main.Control.BoolEnum.None; }
            set { _enabled = value; }
        }

        private main.Control.BoolEnum? _visible;
        [XmlAttribute]
        public main.Control.BoolEnum Visible
        {
            get { return _visible ?? main.Control.BoolEnum.None; }
            set { _visible = value; }
        }

        private main.Control.BoolEnum? _requiresSelection;

        [XmlAttribute]
        public main.Control.BoolEnum RequiresSelection
        {
            get { return _requiresSelection ?? main.Control.BoolEnum.None; }
            set { _requiresSelection = value; }
        }

        private main.Control.BoolEnum? _requiresWritable;

        [XmlAttribute]
        public main.Control.BoolEnum RequiresWritable
        {
            get { return _requiresWritable ?? main.Control.BoolEnum.None; }
            set { _requiresWritable = value; }
        }

        private main.Control.BoolEnum? _requiresEditableLayer;

        [XmlAttribute]
        public main.Control.BoolEnum RequiresEditableLayer
        {
            get { return _requiresEditableLayer ?? main.Control.BoolEnum.None; }
            set { _requiresEditableLayer = value; }
        }

        private main.Control.BoolEnum? _requiresMappable;

        [XmlAttribute]
        public main.Control.BoolEnum RequiresMappable
        {
            get { return _requiresMappable ?? main.Control.BoolEnum.None; }
            set { _requiresMappable = value; }
        }

        [XmlAttribute]
        [DefaultValue(null)]
        public string RequiresTable { get; set; }

        private main.Control.FrontWindowEnum? _requiresFrontWindow;

        [XmlAttribute]
        public main.Control.FrontWindowEnum RequiresFrontWindow
        {
            get { return _requiresFrontWindow ?? main.Control.FrontWindowEnum.None; }
            set { _requiresFrontWindow = value; }
        }

        /// <summary>
        /// True when any requirement attribute was set, even to None, or when RequiresTable is
        /// non-null, an empty string included; Selected, Enabled and Visible do not count.
        /// </summary>
        public bool HasRequirements => 
            this._requiresEditableLayer.HasValue      ||
            this._requiresFrontWindow.HasValue        || 
            _requiresMappable.HasValue                || 
            _requiresWritable.HasValue                ||
            this._requiresSelection.HasValue          || 
            this.RequiresTable != null;
        

        [XmlAttribute]
        [DefaultValue(null)]
        public string SmallIconName { get; set; }

        [XmlAttribute]
        [DefaultValue(null)]
        public string ParentControlName { get; set; }

        /// <summary>
        /// Read by ParentControlUniqueName, with the same MapInfo default as the other application
        /// attributes.
        /// </summary>
        [XmlAttribute] public string ParentControlApplication { get; set; } = @"MapInfo";
    }
}
