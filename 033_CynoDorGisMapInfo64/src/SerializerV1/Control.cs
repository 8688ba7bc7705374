using CynoDor.Gis.MapInfo64.Serializer;
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.SerializerV1
{
    [XmlRoot]
    public class Control
    {
        [XmlIgnore]
        public Guid ControlId { get; set; }

        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string Caption { get; set; }

        [XmlAttribute]
        public int Index { get; set; }

        [XmlAttribute]
        public string KeyTip { get; set; }

        [XmlAttribute]
        public string KeyGesture { get; set; }

        [XmlAttribute]
        public int CommandId { get; set; }

        [XmlAttribute]
        public string Calling { get; set; }

        /// <summary>
        /// Stores Text. This is used primarily for a TextBox control for Serializer properties.
        /// Readonly as a TextBox, the text string will be controlled from the UI/UX
        /// </summary>
        [XmlAttribute]
        public string Text { get; set; }

        /// <summary>
        /// Stores Cursor. This is used primarily for a TextBox control for Serializer properties.
        /// Readonly as a TextBox, the text string will be controlled from the UI/UX
        /// </summary>
        [XmlAttribute]
        public string Cursor { get; set; }

        /// <summary>
        /// Stores CursorDLL. This is used primarily for a TextBox control for Serializer properties.
        /// Readonly as a TextBox, the text string will be controlled from the UI/UX
        /// </summary>
        [XmlAttribute]
        public string CursorDLL { get; set; }

        /// <summary>
        /// Stores DrawMode. This is used primarily for a TextBox control for Serializer properties.
        /// Readonly as a TextBox, the text string will be controlled from the UI/UX
        /// </summary>
        [XmlAttribute]
        public int DrawMode { get; set; }

        [XmlAttribute]
        public Serializer.Control.TypeEnum Type { get; set; }

        [XmlAttribute]
        public bool Enabled { get; set; }

        [XmlAttribute]
        public bool MaxIndex { get; set; }

        [XmlAttribute]
        public bool Inline { get; set; }

        [XmlAttribute("Visible")]
        public string VisibleString { get; set; }

        /// <summary>
        /// Stores boolean value if Control is Visible or not. This is used primarily for a Checkbox control for Serializer properties.
        /// </summary>
        [XmlIgnore()]
        public bool? Visible
        {
            get
            {
                if (String.IsNullOrEmpty(VisibleString))
                    return null;
                else
                    return bool.Parse(VisibleString);
            }
            set => VisibleString = value.HasValue? value.ToString() : null;
        }

        /// <summary>
        /// Stores boolean value showing Modifier Key. If ModifierKeys = True, then draw modifier key on drawing of button.
        /// This is used primarily for a Checkbox control for Serializer properties.
        /// </summary>
        [XmlAttribute]
        public bool ModifierKeys { get; set; }

        [XmlAttribute("IsLarge")]
        public string IsLargeString { get; set; }

        /// <summary>
        /// Stores boolean value showing wheter size is Large or not. This is used primarily for a Checkbox control for Serializer properties.
        /// If true, icon shows on large size, if false only on small size icon is presented
        /// </summary>
        [XmlIgnore()]
        public bool? IsLarge
        {
            get
            {
                if (String.IsNullOrEmpty(IsLargeString))
                    return null;
                else
                    return bool.Parse(IsLargeString);
            }
            set => IsLargeString = value.HasValue ? value.ToString() : null;
        }

        /// <summary>
        /// Stores base string for small icons. This is used primarily for a TextBox control for Serializer properties.
        /// Readonly as a TextBox, the text string will be controlled from the UI/UX
        /// Name and sizes of icons will be given automatically from the UI/UX
        /// </summary>
        [XmlAttribute]
        public string SmallIconName { get; set; }

        /// <summary>
        /// Stores base string for large icons. This is used primarily for a TextBox control for Serializer properties.
        /// Readonly as a TextBox, the text string will be controlled from the UI/UX
        /// Name and sizes of icons will be given automatically from the UI/UX
        /// </summary>
        [XmlAttribute]
        public string LargeIconName { get; set; }

        /// <summary>
        /// Sotres name of dll, if resources contain icons. This is used primarily for a TextBox control for Serializer properties.
        /// Readonly as a TextBox, the text string will be controlled from the UI/UX.
        /// If icons are stored in a specified dll, name need to be equal to the name of dll, placed in the same folder of .mbx.
        /// Name of icons file will start with given name above, if it is not empty or on the start of name of .mbx
        /// </summary>
        [XmlAttribute]
        public string IconDLL { get; set; }

        [XmlAttribute]
        public string ToolTipDescription { get; set; }

        [XmlAttribute]
        public string ToolTipText { get; set; }

        [XmlAttribute]
        public string ToolTipDisabledText { get; set; }

        [XmlAttribute]
        public string Application { get; set; }

        [XmlAttribute]
        public string RunCommand { get; set; }

        [XmlAttribute]
        public Control.RequiresEnum Requires { get; set; }

        [XmlAttribute]
        public int HelpId { get; set; }

        public List<Control> Controls { get; set; }

        [XmlAttribute]
        public Serializer.Control.OrientationEnum Orientation { get; set; }

        [XmlAttribute]
        public string Comment { get; set; }

        [XmlAttribute]
        public int Width { get; set; }

        [XmlAttribute]
        public string ParentControlName { get; set; }

        public enum RequiresEnum
        {
            [XmlEnum]
            None,
            [XmlEnum]
            Selection,
            [XmlEnum]
            SelectionEditable,
            [XmlEnum]
            LayerEditable,
            [XmlEnum]
            FrontMap,
        }
    }
}
