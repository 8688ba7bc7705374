/*
 * Represents a context menu as an IMiXml node whose real content is a list of ribbon Control
 * children that can be added, removed and enumerated. Only Name (as an attribute), Index,
 * ParentControlName, Groups, Controls and Tabs are serialized. The rest are XmlIgnore members,
 * several of them pinned to constants such as Application "MapInfo" and Type Unknown, with setters
 * that discard values. Children, AddChild and both RemoveChild overloads all operate on the one
 * Controls list. Clone yields a menu with no children.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using CynoDor.Gis.MapInfo64.Contracts;
using CynoDor.Gis.MapInfo64.SerializerV1;
using MapInfo.Ribbon;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    [XmlRoot]
    public class ContextMenu : IRibbonXml, IMiXml
    {
        /// <summary>
        /// macros internal group
        /// </summary>
        [XmlIgnore]
        public MiUiGroup UiGroup { get; set; }

        /// <summary>
        /// Name
        /// </summary>
        [XmlAttribute]
        public string Name { get; set; }

        public string ParentControlName { get; set; }

        [XmlIgnore]
        public string SmallIconName { get; set; }

        [XmlIgnore]
        public bool? Inline { get; set; }

        [XmlIgnore]
        public bool? IsContextual { get; set; }

        [XmlIgnore]
        public string KeyGesture { get; set; }

        [XmlIgnore]
        public int CommandId { get; set; }

        [XmlIgnore]
        public string Calling { get; set; }

        [XmlIgnore]
        public string CallingParameters { get; set; }

        [XmlIgnore]
        public string RunCommand { get; set; }

        [XmlIgnore]
        public string Cursor { get; set; }

        [XmlIgnore]
        public string OriginalCursor { get; set; }

        [XmlIgnore]
        public string CursorDll { get; set; }

        [XmlIgnore]
        public int DrawMode { get; set; }

        [XmlIgnore]
        public bool? Enabled { get; set; }

#region Tooltip Texts

        [XmlIgnore]
        public string ToolTipDescription { get; set; }

        [XmlIgnore]
        public string ToolTipText { get; set; }

        [XmlIgnore]
        public string ToolTipDisabledText { get; set; }

#endregion

        [XmlIgnore]
        public bool? IsToggle { get; set; }

        [XmlIgnore]
        public bool? IsSelected { get; set; }

        [XmlIgnore]
        public bool? ModifierKeys { get; set; }

        [XmlIgnore]
        public string IconDll { get; set; }

        [XmlIgnore]
        public Control.RequiresEnum Requires { get; set; }

        [XmlIgnore]
        public int HelpId { get; set; }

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

        [XmlIgnore]
        public string LargeIconName { get; set; }

        public List<Group> Groups { get; set; }

        public List<Control> Controls { get; set; }

        [XmlIgnore]
        public string ParentControlUniqueName { get; }

        /// <summary>
        /// Fixed to "MapInfo", so IsMapInfoControl is always true and the Application assignment in
        /// Clone has no effect.
        /// </summary>
        [XmlIgnore]
        public string Application
        {
            get { return "MapInfo"; }
            set { }
        }

        [XmlIgnore]
        public string KeyTip
        {
            get { return string.Empty; }
            set { }
        }

        /// <summary>
        /// When Controls is null the sequence is empty.
        /// </summary>
        [XmlIgnore]
        public IEnumerable<IMiXml> Children
        {
            // The iterator runs lazily. Adding or removing controls while a caller is still
            // enumerating Children makes the List enumerator throw InvalidOperationException.
            get
            {
                if (Controls == null)
                {
                    yield break;
                }
                else
                {
                    foreach (var control in this.Controls)
                    {
                        yield return control;
                    }
                }

            }
        }

        [XmlIgnore]
        public bool? Visible
        {
            get { return true; }
            set { }
        }

        /// <summary>
        /// Creates Controls on first use, then accepts only Control instances that are not already
        /// in the list by Control's equality; other IMiXml types are ignored.
        /// </summary>
        public void AddChild(IMiXml xml)
        {
            if (Controls == null)
            {
                Controls = new List<Control>();
            }
            var toAdd = xml as Control;
            if (toAdd != null)
            {
                if (!Controls.Contains(toAdd))
                {
                    // An Index greater than Count appends; any Index from zero up to Count inserts
                    // at that position. Example: with two controls, Index 4 appends as the third,
                    // and Index 0 puts the control first and shifts the other two down.
                    if (toAdd.Index > Controls.Count)
                        Controls.Add(toAdd);
                    else
                        Controls.Insert(toAdd.Index, toAdd);
                }
            }
        }

        /// <summary>
        /// Unlike AddChild, this does not create Controls, so the list must already exist.
        /// Non-Control arguments are ignored.
        /// </summary>
        public void RemoveChild(IMiXml xml)
        {
            var toRemove = xml as Control;
            if (toRemove != null)
            {
                Controls.Remove(toRemove);
            }
        }

        public List<Tab> Tabs { get; set; }

        /// <summary>
        /// Removes only the first control whose Name and Application both match according to
        /// IsEqual.
        /// </summary>
        public void RemoveChild(string name, string application)
        {
            var child = Controls.FirstOrDefault(con => con.Name.IsEqual(name, true) && con.Application.IsEqual(application, true));
            if (child != null)
                Controls.Remove(child);
        }

        [XmlIgnore]
        public string Caption
        {
            get { return string.Empty; }
            set { }
        }
        [XmlIgnore]
        public bool? IsLarge { get; set; }

        [XmlIgnore]
        public string Comment
        {
            get { return string.Empty; }
            set { }
        }

        [XmlIgnore]
        public Control.TypeEnum Type
        {
            get { return Control.TypeEnum.Unknown; }
            set { }
        }

        /// <summary>
        /// The copy takes only Name and Index from this menu. It has no Controls, Groups or Tabs,
        /// and its ChangingState is a new instance rather than the source's.
        /// </summary>
        public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState)
        {
            var contextMenu = new ContextMenu();

            contextMenu.Name = this.Name;
            contextMenu.Application = this.Application;
            contextMenu.Index = this.Index;

            return contextMenu;
        }

        /// <summary>
        /// Since Application always returns "MapInfo", this is true for every context menu.
        /// </summary>
        [XmlIgnore]
        public bool IsMapInfoControl
        {
            get
            {
                if (Application == "MapInfo" || Application == "MapInfoRT")
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Controls Index
        /// </summary>
        public int Index { get; set; }

        [XmlIgnore]
        public bool? MaxIndex { get; set; }

        [XmlIgnore]
        public string TabName { get; set; }

        /// <summary>
        /// Has no setter, so each menu keeps the StateOfChange created with it.
        /// </summary>
        [XmlIgnore]
        public StateOfChange ChangingState { get; } = new StateOfChange();
    }
}
