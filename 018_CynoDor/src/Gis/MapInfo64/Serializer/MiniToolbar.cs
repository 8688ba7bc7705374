/*
 * Serializable mini toolbar node that keeps an ordered Controls list and fills the rest of IMiXml
 * with properties that are mostly XmlIgnore. Caption, Visible and Type return fixed values, and
 * their setters discard input. Children, AddChild and the two RemoveChild overloads manage the
 * Controls list, and Clone turns the toolbar into a bare Group.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using CynoDor.Gis.MapInfo64.Contracts;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    [XmlRoot]
    public class MiniToolbar : IMiXml
    {

        #region Propriétés

        [XmlIgnore]
        public bool IsMapInfoControl
        {
            get
            {
                // The comparison is exact and case-sensitive: "MapInfo" and "MapInfoRT" count,
                // while "mapinfo" or null do not.
                return Application == "MapInfo" || Application == "MapInfoRT";
            }
        }
        [XmlIgnore]
        public MiUiGroup UiGroup { get; set; }
        /// <summary>
        /// Name is not serialized, so in XML a toolbar is identified only by Application, Index,
        /// KeyTip, the parent fields and its lists.
        /// </summary>
        [XmlIgnore]
        public string Name { get; set; }
        /// <summary>
        /// ParentControlName, ParentControlType, Index and KeyTip have no XmlIgnore, so
        /// XmlSerializer writes them as child elements.
        /// </summary>
        public string ParentControlName { get; set; }
        [XmlIgnore]
        public string ParentControlUniqueName { get; set; }
        public string ParentControlType { get; set; }
        [XmlIgnore]
        public string SmallIconName { get; set; }
        [XmlIgnore]
        public string LargeIconName { get; set; }
        public int Index { get; set; }
        public string KeyTip { get; set; }
        [XmlIgnore]
        public bool? IsLarge { get; set; }
        [XmlIgnore]
        public bool? Inline { get; set; }
        [XmlIgnore]
        public bool? IsContextual { get; set; }
        [XmlIgnore]
        public bool? MaxIndex { get; set; }
        [XmlIgnore]
        public string TabName { get; set; }
        /// <summary>
        /// Always reads as empty and discards writes.
        /// </summary>
        [XmlIgnore]
        public string Caption { get { return ""; } set { } }

        #region user's Button

        //Menu Item control
        [XmlIgnore]
        public string KeyGesture { get; set; }
        [XmlIgnore]
        public bool? Enabled { get; set; } = true;

        //MapInfo MenuItem control
        //Uniquement pour le context menu
        [XmlIgnore]
        public int CommandId { get; set; }

        //Shared property - shared par MiCall, MiRunCommand et MapBasic
        [XmlIgnore]
        public string Calling { get; set; }
        [XmlIgnore]
        public string CallingParameters { get; set; }

        //Utilisation de MiCall
        [XmlIgnore]
        public string RunCommand { get; set; }

        //Utilisation de MiMapMode
        [XmlIgnore]
        public string Cursor { get; set; }
        [XmlIgnore]
        public string OriginalCursor { get; set; }
        [XmlIgnore]
        public string CursorDll { get; set; }
        [XmlIgnore]
        public int DrawMode { get; set; }

        //Uitlisation de MiToggleButton
        [XmlIgnore]
        public bool? IsToggle { get; set; }

        //Utilisation de MiMenu & MiMenuItem
        [XmlIgnore]
        public bool? IsSelected { get; set; }
        //Peut être utilisé pour tous les types de boutons MapInfo.
        [XmlIgnore]
        public bool? ModifierKeys { get; set; }
        [XmlIgnore]
        public string IconDll { get; set; }
        [XmlIgnore]
        public string Comment { get; set; }
        [XmlIgnore]
        public string ToolTipDescription { get; set; }
        [XmlIgnore]
        public string ToolTipText { get; set; }
        [XmlIgnore]
        public string ToolTipDisabledText { get; set; }

        //Button control
        [XmlIgnore]
        public Control.RequiresEnum Requires { get; set; }
        [XmlIgnore]
        public int HelpId { get; set; }

        #endregion

        //DropDownMenuGroup
        [XmlIgnore]
        public Control.OrientationEnum Orientation { get; set; }

        [XmlIgnore]
        public Control.BoolEnum RequiresSelection { get; set; }
        [XmlIgnore]
        public Control.BoolEnum RequiresReadOnly { get; set; }
        [XmlIgnore]
        public Control.BoolEnum RequiresEditable { get; set; }
        [XmlIgnore]
        public Control.BoolEnum RequiresMappable { get; set; }
        [XmlIgnore]
        public string RequiresTable { get; set; }
        [XmlIgnore]
        public Control.FrontWindowEnum RequiresFrontWindow { get; set; }
        [XmlIgnore]
        public Control.EditionFlagsEnum HideInEdition { get; set; }
        [XmlIgnore]
        public int Width { get; set; }
        [XmlIgnore]
        public string Text { get; set; }
        [XmlIgnore]
        public int Height { get; set; }
        [XmlIgnore]
        public Control.RequireFlagsEnum RequireFlags { get; set; }
        /// <summary>
        /// Application is the only property here written as an XML attribute.
        /// </summary>
        [XmlAttribute]
        public string Application { get; set; }

        //Composition
        public List<Group> Groups { get; set; }
        /// <summary>
        /// Groups, Controls and Tabs are written as elements when they are not null.
        /// </summary>
        public List<Control> Controls { get; set; }

        /// <summary>
        /// Always Unknown, and assignments are discarded.
        /// </summary>
        [XmlIgnore]
        public Control.TypeEnum Type
        {
            get
            {
                return Control.TypeEnum.Unknown;
            }
            set
            {

            }
        }
        /// <summary>
        /// Lazy iterator that yields nothing while Controls is null, and the list throws if it is
        /// modified during enumeration.
        /// </summary>
        [XmlIgnore]
        public IEnumerable<IMiXml> Children
        {
            get
            {
                if (Controls != null)
                {
                    foreach (Control c in Controls)
                    {
                        yield return c;
                    }
                }
            }
        }
        /// <summary>
        /// Always reports visible and discards writes.
        /// </summary>
        [XmlIgnore]
        public bool? Visible { get { return true; } set { } }
        #endregion

        /// <summary>
        /// Unlike Group.AddChild, duplicates are found with Contains, which uses the Control's
        /// Equals and not the name. A distinct Control carrying an existing name is still added.
        /// </summary>
        public void AddChild(IMiXml xml)
        {
            if (Controls == null) Controls = new List<Control>();

            Control xmlAsControl = xml as Control;
            if (xmlAsControl != null && !Controls.Contains(xmlAsControl))
            {
                // Same placement as in Group: with 2 children, Index 4 lands at position 2, while
                // Index 0 inserts in front. A negative Index makes Insert throw.
                if (xmlAsControl.Index > Controls.Count)
                {
                    Controls.Add(xmlAsControl);
                }
                else
                {
                    Controls.Insert(xmlAsControl.Index, xmlAsControl);
                }
            }
        }

        /// <summary>
        /// Makes a single attempt through List.Remove using the Control's Equals, with no
        /// name-based fallback as in Group. Input that is not a Control is ignored.
        /// </summary>
        public void RemoveChild(IMiXml xml)
        {
            Control child = xml as Control;
            if (child != null)
                Controls.Remove(child);

        }
        public List<Tab> Tabs { get; set; }
        /// <summary>
        /// Removes the first child whose Name and Application match by IsEqual, and leaves the list
        /// unchanged when none does.
        /// </summary>
        public void RemoveChild(string name, string application)
        {
            var ctrl = Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
            if (ctrl != null)
            {
                Controls.Remove(ctrl);
            }
        }
        /// <summary>
        /// Returns a Group, not a MiniToolbar, carrying only Name and Application. Children, Index
        /// and every other field are not copied, whatever the arguments are.
        /// </summary>
        public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState)
        {
            return new Group
            {
                Name = Name,
                Application = Application
            };
        }

        /// <summary>
        /// Défini si la propriété du groupe a changé ou non dans le but de savoir s'il est
        /// nécessaire de traiter la mise à jour
        /// </summary>
        [XmlIgnore()]
        public StateOfChange ChangingState { get; } = new StateOfChange();

    }
}
