/*
 * Wraps a backstage option tab as an IMiXml node whose only real content is a list of ribbon
 * Control children. A tab is created either empty, for XmlSerializer, or from a SerializerV1 tab,
 * whose controls are converted one by one using the supplied resources. Children, AddChild and
 * both RemoveChild overloads all work on that one Controls list. Name, Caption, Application and
 * Visible ignore assignments and return constants.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Documents;
using System.Xml.Serialization;
using CynoDor.Gis.MapInfo64.Contracts;
using CynoDor.Gis.MapInfo64.SerializerV1;
using MapInfo.Ribbon;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    /// <summary>
    /// XmlSerializer writes only Groups, Controls, ParentControlName and Tabs for this type. Every
    /// other property is XmlIgnore, so values such as Index or KeyTip set on an instance are not
    /// kept across a save and reload.
    /// </summary>
    [XmlRoot]
    public class BackStageOptionTab : IMiXml
    {
        public List<Group> Groups { get; set; }

        public List<Control> Controls { get; set; }

        /// <summary>
        /// macros internal group
        /// </summary>
        [XmlIgnore]
        public MiUiGroup UiGroup { get; set; }

        [XmlIgnore]
        public string SmallIconName { get; set; }

        [XmlIgnore]
        public string LargeIconName { get; set; }

        [XmlIgnore]
        public int Index { get; set; }

        [XmlIgnore]
        public string KeyTip { get; set; }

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
        public bool? IsToggle { get; set; }

        [XmlIgnore]
        public bool? IsSelected { get; set; }

        [XmlIgnore]
        public bool? ModifierKeys { get; set; }

        [XmlIgnore]
        public string Comment { get; set; }

        [XmlIgnore]
        public string ToolTipDescription { get; set; }

        [XmlIgnore]
        public string ToolTipText { get; set; }

        [XmlIgnore]
        public string ToolTipDisabledText { get; set; }

        [XmlIgnore]
        public Control.TypeEnum Type { get; set; }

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
        public bool? MaxIndex { get; set; }

        [XmlIgnore]
        public string TabName { get; set; }

        public BackStageOptionTab()
        {

        }

        /// <summary>
        /// Controls has no initializer, so the null check always creates a fresh list here. Groups
        /// and Tabs stay null, and the tab holds one converted Control per V1 control, in the V1
        /// order.
        /// </summary>
        public BackStageOptionTab(SerializerV1.BackStageOptionTab backStageOptionTab, List<Resource> resources)
        {
            if (Controls == null)
            {
                Controls = new List<Control>();
            }
            foreach (var control in backStageOptionTab.Controls)
            {
                Controls.Add(new Control(control, resources));
            }
        }


        /// <summary>
        /// Returns the same constant for every instance and discards assigned values, so all tabs
        /// report one name.
        /// </summary>
        [XmlIgnore]
        public string Name
        {
            get { return "BackStageOptionTab4711"; }
            set { }
        }

        [XmlIgnore]
        public string ParentControlUniqueName { get; }

        public string ParentControlName { get; set; }

        [XmlIgnore]
        public string Caption
        {
            get { return ""; }
            set { }
        }

        [XmlIgnore]
        public bool? IsLarge { get; set; }

        /// <summary>
        /// Always an empty string, which makes IsMapInfoControl below false for this type.
        /// </summary>
        [XmlIgnore]
        public string Application
        {
            get { return ""; }
            set { }
        }

        [XmlIgnore]
        public bool? Visible
        {
            get { return true; }
            set { }
        }

        /// <summary>
        /// When Controls is null the sequence is empty.
        /// </summary>
        [XmlIgnore]
        public IEnumerable<IMiXml> Children
        {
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

        /// <summary>
        /// Adds only Control instances; any other IMiXml is ignored, and a control already in the
        /// list (by Control's equality) is not added twice.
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
                    // An Index beyond the list end appends; otherwise Insert places the control at
                    // that position and shifts later items. Example: with three controls, Index 5
                    // appends as the fourth, Index 3 also ends up fourth via Insert, and Index 1
                    // becomes the second item.
                    if (toAdd.Index > Controls.Count)
                        Controls.Add(toAdd);
                    else
                        Controls.Insert(toAdd.Index, toAdd);
                }
            }
        }

        /// <summary>
        /// Non-Control arguments are ignored. Unlike AddChild, this does not create Controls, so
        /// the list must already exist.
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
        /// IsEqual; later duplicates stay.
        /// </summary>
        public void RemoveChild(string name, string application)
        {
            var child = Controls.FirstOrDefault(con => con.Name.IsEqual(name, true) && con.Application.IsEqual(application, true));
            if (child != null)
                Controls.Remove(child);
        }

        public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Because Application is the empty string, this evaluates to false for every instance.
        /// </summary>
        [XmlIgnore]
        public bool IsMapInfoControl
        {
            get
            {
                return Application == "MapInfo" || Application == "MapInfoRT";
            }
        }

        [XmlIgnore]
        public bool? Enabled { get; set; } = true;

        /// <summary>
        /// Has no setter, so each tab keeps the one StateOfChange created with it.
        /// </summary>
        [XmlIgnore]
        public StateOfChange ChangingState { get; } = new StateOfChange();
    }
}
