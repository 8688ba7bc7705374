/*
 * Holds the attributes that ribbon controls share when XmlSerializer reads and writes them, and
 * derives from those attributes the values the rest of the code keys on. Application is prefixed
 * to Name and ParentControlName to form unique names, unless it is empty or MapInfo. Five named
 * buttons have their Application forced to MapCAD when it is set. Visible and MaxIndex wrap
 * nullable booleans over string attributes, and HideInEdition is a flags field that EditionRead
 * and EditionEdit read and toggle bit by bit.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

using CynoDor.Gis.MapInfo64.Contracts;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    public abstract class BaseControl
    {
        #region Private Attributes

        /// <summary>
        /// Backing field for Application, needed because its setter may replace the assigned value.
        /// </summary>
        private string _application;

        #endregion Private Attributes

        #region Public Properties

        [XmlAttribute]
        public string Name { get; set; }

        [XmlIgnore]
        public string UniqueName
        {
            get
            {
                // Example: Application MapCAD and Name Snap give MapCADSnap, while a null or empty
                // Application, or one equal to MapInfo per IsEqual, gives Snap alone.
                if (!string.IsNullOrEmpty(Application) && !Application.IsEqual("MapInfo", true))
                {
                    return Application + Name;
                }
                return Name;
            }
        }

        [XmlIgnore]
        public string ParentControlUniqueName
        {
            get
            {
                // Built by the same rule as UniqueName, so a child's ParentControlUniqueName
                // equals its parent's UniqueName when the parent's Name matches ParentControlName
                // and both share the Application.
                if (!string.IsNullOrEmpty(Application) && !Application.IsEqual("MapInfo", true))
                {
                    return Application + ParentControlName;
                }
                return ParentControlName;
            }
        }

        [XmlAttribute]
        public string Application
        {
            get { return _application; }
            set
            {
                // The override reads Name at the moment of assignment, so Name must already be set
                // for these five buttons to get MapCAD; the incoming value is then dropped.
                if (Name == "ClipboardCopyButton2" ||
                    Name == "ClipboardPasteButton2" ||
                    Name == "DisagregateButton2" ||
                    Name == "SpatialConvertToPolylineButton2" ||
                    Name == "CreatePointsButton2")
                {
                    this._application = "MapCAD";
                }
                else
                {
                    this._application = value;
                }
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

        [XmlAttribute("Visible")]
        public string VisibleString { get; set; }

        /// <summary>
        /// Only a "False" value is written, in any casing, as bool.Parse reads it. "True" or
        /// empty is left out, and a missing attribute reads back as null.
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
                if (string.IsNullOrEmpty(VisibleString))
                    return null;

                // Any text other than true or false, in some casing, makes bool.Parse throw a
                // FormatException.
                return bool.Parse(VisibleString);
            }
            set
            {
                // Writes True or False through bool.ToString; null clears the string, so
                // XmlSerializer leaves the attribute out.
                this.VisibleString = value == null ? null : value.ToString();
            }
        }

        /// <summary>
        /// Unlike VisibleString, this has no ShouldSerialize method, so any non-null value is
        /// written, True included.
        /// </summary>
        [XmlAttribute("MaxIndex")]
        public string MaxIndexString { get; set; }

        [XmlIgnore]
        public bool? MaxIndex
        {
            get
            {
                if (string.IsNullOrEmpty(MaxIndexString))
                    return null;

                return bool.Parse(MaxIndexString);
            }
            set
            {
                this.MaxIndexString = value == null ? null : value.ToString();
            }
        }

        #endregion Public Properties

        #region Helper Properties

        [XmlIgnore]
        public bool IsMapInfoControl
        {
            get
            {
                // Compares Application exactly against MapInfo and MapInfoRT, and still excludes
                // the five buttons that the Application setter moves to MapCAD.
                return (Application == "MapInfo" || Application == "MapInfoRT") &&
                       (Name != "ClipboardCopyButton2"
                        && Name != "ClipboardPasteButton2"
                        && Name != "DisagregateButton2"
                        && Name != "SpatialConvertToPolylineButton2"
                        && Name != "CreatePointsButton2");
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

        [XmlIgnore]
        public string FileName
        {
            get
            {
                // Comes from Ribbon.FileName rather than from this control, and
                // IsMapInfoRTresource tests it against MapInfoRT.
                return Ribbon.FileName;
                
            }
        }

        [XmlAttribute]
        public virtual Control.EditionFlagsEnum HideInEdition { get; set; }

        public bool ShouldSerializeHideInEdition()
        {
          

            // Zero means no edition hides the control, so the attribute is left out.
            return this.HideInEdition != 0;
        }

        [XmlIgnore]
        public bool EditionRead
        {
            get
            {
                return !HideInEdition.HasFlag(Control.EditionFlagsEnum.Read);
            }
            set
            {
                // EditionRead true means the Read bit is clear; for example, HideInEdition
                // Read|Edit becomes Edit alone when EditionRead is set true, and setting it false
                // again adds Read back.
                if (!value)
                    HideInEdition |= Control.EditionFlagsEnum.Read;
                else
                    HideInEdition &= ~Control.EditionFlagsEnum.Read;
            }
        }

        [XmlIgnore]
        public bool EditionEdit
        {
            get
            {
                return !HideInEdition.HasFlag(Control.EditionFlagsEnum.Edit);
            }
            set
            {
                // Works like EditionRead but on the Edit bit, leaving the other flags untouched.
                if (!value)
                    HideInEdition |= Control.EditionFlagsEnum.Edit;
                else
                    HideInEdition &= ~Control.EditionFlagsEnum.Edit;
            }
        }

        #endregion Helper Properties
    }
}
