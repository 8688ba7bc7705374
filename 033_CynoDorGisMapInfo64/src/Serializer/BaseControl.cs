/*
 * Serves as the shared base for XML-serialized ribbon controls, holding their name, caption,
 * parent, tooltip and edition attributes. UniqueName and ParentControlUniqueName prefix names with
 * Application, and IsMapInfoControl tests it. Visible and MaxIndex are stored as strings so an
 * unset value can be left out of the XML.
 */
using System;
using System.Xml.Serialization;
using MapInfo.Ribbon;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    public abstract class BaseControl
    {
        /// <summary>
        /// Name
        /// </summary>
        [XmlAttribute]
        public string Name { get; set; }

        /// <summary>
        /// Names are prefixed with Application unless it is empty or equals "MapInfo" per IsEqual.
        /// Example: Application "MapCAD" and Name "Snap" give "MapCADSnap". Application "MapInfoRT"
        /// also gets a prefix, because only "MapInfo" is excluded.
        /// </summary>
        [XmlIgnore]
        public string UniqueName
        {
            get
            {
                if (!string.IsNullOrEmpty(this.Application) && !this.Application.IsEqual("MapInfo", true))
                {
                    return Application + Name;
                }
                else
                {
                    return Name;
                }
            }
        }

        /// <summary>
        /// Uses the same prefix rule as UniqueName, applied to ParentControlName, so a child and
        /// its parent resolve to matching unique names when they share an Application.
        /// </summary>
        [XmlIgnore]
        public string ParentControlUniqueName
        {
            get
            {
                if (!string.IsNullOrEmpty(this.Application) && !this.Application.IsEqual("MapInfo", true))
                {
                    return Application + ParentControlName;
                }
                else
                {
                    return ParentControlName;
                }
            }
        }

        private string _application;
        [XmlAttribute]
        public string Application
        {
            get
            {
                return _application;
            }
            // The override reads Name at assignment time. The five listed buttons are forced to
            // "MapCAD" only if Name was set before Application; otherwise the given value is
            // stored as is.
            set
            {
                if (this.Name == "ClipboardCopyButton2" || this.Name == "ClipboardPasteButton2" ||
                    this.Name == "DisagregateButton2" || this.Name == "SpatialConvertToPolylineButton2" ||
                    this.Name == "CreatePointsButton2")
                    _application = "MapCAD";
                else
                    _application = value;
            }
        }

        [XmlAttribute]
        public string Caption { get; set; }

        [XmlAttribute]
        public string ParentControlName { get; set; }

        [XmlIgnore]
        public string TabName { get; set; }

        [XmlAttribute]
        public int Index { get; set; }

        [XmlAttribute]
        public string KeyTip { get; set; }

        [XmlAttribute]
        public string ToolTipDescription { get; set; }
        [XmlAttribute]
        public string ToolTipText { get; set; }
        [XmlAttribute]
        public string ToolTipDisabledText { get; set; }

        [XmlAttribute(nameof(Visible))]
        public string VisibleString { get; set; }

        /// <summary>
        /// Visible is written only when it is false. True or unset produces no attribute, and that
        /// reads back as null.
        /// </summary>
        public bool ShouldSerializeVisibleString()
        {
            return string.Equals(VisibleString, false.ToString(), StringComparison.OrdinalIgnoreCase);
        }

        [XmlIgnore]
        public bool? Visible
        {
            get
            {
                // An empty string means unset. Any other text must be parseable by bool.Parse, or
                // the getter throws FormatException.
                return string.IsNullOrEmpty(VisibleString) ? null : (bool?)bool.Parse(VisibleString);
            }
            set
            {
                VisibleString = value.HasValue ? value.ToString() : null;
            }
        }
        /// <summary>
        /// Has no ShouldSerialize method, so MaxIndex is written whenever it holds "True" or
        /// "False".
        /// </summary>
        [XmlAttribute(nameof(MaxIndex))]
        public string MaxIndexString { get; set; }

        [XmlIgnore]
        public bool? MaxIndex
        {
            get
            {
                return string.IsNullOrEmpty(MaxIndexString) ? null : (bool?)bool.Parse(MaxIndexString);
            }
            set
            {
                MaxIndexString = value.HasValue ? value.ToString() : null;
            }
        }

        /// <summary>
        /// The five button names are excluded again here, so they count as non-MapInfo even when
        /// the Application setter's override did not fire.
        /// </summary>
        [XmlIgnore]
        public bool IsMapInfoControl
        {
            get
            {
                if (Application == "MapInfo" || Application == "MapInfoRT")
                {
                    return !(this.Name == "ClipboardCopyButton2" || this.Name == "ClipboardPasteButton2" || this.Name == "DisagregateButton2" ||
                        this.Name == "SpatialConvertToPolylineButton2" || this.Name == "CreatePointsButton2");
                }
                return false;
            }
        }

        [XmlIgnore]
        public bool IsMapInfoRTresource
        {
            get
            {
                return FileName.IsEqual("MapInfoRT", true);
            }
        }

        /// <summary>
        /// Comes from Ribbon.FileName, not from any member of this control.
        /// </summary>
        [XmlIgnore]
        public string FileName => Ribbon.FileName;

        [XmlAttribute(nameof(HideInEdition))]
        public virtual Control.EditionFlagsEnum HideInEdition { get; set; }

        /// <summary>
        /// HideInEdition is written only when at least one flag is set.
        /// </summary>
        public bool ShouldSerializeHideInEdition()
        {
            return HideInEdition != Control.EditionFlagsEnum.None;
        }

        /// <summary>
        /// This and EditionEdit invert the hide flags: setting false adds the flag, setting true
        /// clears it, and other flags are left untouched. Example: starting from Read, setting
        /// EditionEdit false gives Read|Edit; setting EditionRead true then leaves Edit.
        /// </summary>
        [XmlIgnore]
        public bool EditionRead
        {
            get { return !HideInEdition.HasFlag(Control.EditionFlagsEnum.Read); }
            set { if (!value) HideInEdition = HideInEdition | Control.EditionFlagsEnum.Read; else HideInEdition = HideInEdition & ~Control.EditionFlagsEnum.Read; }
        }

        [XmlIgnore]
        public bool EditionEdit
        {
            get { return !HideInEdition.HasFlag(Control.EditionFlagsEnum.Edit); }
            set { if (!value) HideInEdition = HideInEdition | Control.EditionFlagsEnum.Edit; else HideInEdition = HideInEdition & ~Control.EditionFlagsEnum.Edit; }

        }
    }
}
