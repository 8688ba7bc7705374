/*
 * Describes a node in a ribbon definition tree shared by tabs, groups and controls. Nested nodes
 * are reached through Children and changed with AddChild and RemoveChild, while typed lists of
 * Tab, Group and Control hold members. The many properties mirror ribbon attributes, and several
 * are nullable bools so that an unset value differs from false. Clone builds an IRibbonXml from a
 * MapInfo-control flag and a StateOfChange, which ChangingState and IsMapInfoControl expose on a
 * node.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using static CynoDor.Gis.MapInfo64.Serializer.Control;
using CynoDor.Gis.MapInfo64.Serializer;

namespace CynoDor.Gis.MapInfo64.Contracts
{
    public interface IMiXml
    {
        IEnumerable<IMiXml> Children { get; }
        MiUiGroup UiGroup { get; set; }
        void AddChild(IMiXml xml);
        void RemoveChild(IMiXml xml);
        List<Tab> Tabs { get; set; }
        List<Group> Groups { get; set; }
        List<Control> Controls { get; set; }
        /// <summary>
        /// This overload identifies the child by name and application instead of by reference.
        /// </summary>
        void RemoveChild(string name, string application);
        IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState);
        StateOfChange ChangingState { get; }
        bool IsMapInfoControl { get; }

        string Name { get; set; }

        string ParentControlName { get; set; }

        string Caption { get; set; }

        /// <summary>
        /// Null is distinct from false; the tab helpers in RibbonExtensions read a null group
        /// Visible as visible.
        /// </summary>
        bool? Visible { get; set; }

        bool? Enabled { get; set; }

        string Application { get; set; }
        string SmallIconName { get; set; }
        string LargeIconName { get; set; }
        int Index { get; set; }
        string KeyTip { get; set; }
        bool? IsLarge { get; set; }

        bool? Inline { get; set; }

        bool? IsContextual { get; set; }

        string KeyGesture { get; set; }

        int CommandId { get; set; }

        string Calling { get; set; }

        string CallingParameters { get; set; }

        string RunCommand { get; set; }

        string Cursor { get; set; }

        string OriginalCursor { get; set; }

        string CursorDll { get; set; }

        int DrawMode { get; set; }

        bool? IsToggle { get; set; }

        bool? IsSelected { get; set; }

        bool? ModifierKeys { get; set; }

        string ToolTipDescription { get; set; }

        string ToolTipText { get; set; }

        string ToolTipDisabledText { get; set; }

        string Comment { get; set; }
        TypeEnum Type { get; set; }
        string IconDll { get; set; }

        RequiresEnum Requires { get; set; }

        int HelpId { get; set; }

        OrientationEnum Orientation { get; set; }

        BoolEnum RequiresSelection { get; set; }

        BoolEnum RequiresReadOnly { get; set; }

        BoolEnum RequiresEditable { get; set; }

        BoolEnum RequiresMappable { get; set; }

        string RequiresTable { get; set; }

        FrontWindowEnum RequiresFrontWindow { get; set; }

        int Width { get; set; }

        string Text { get; set; }

        int Height { get; set; }

        RequireFlagsEnum RequireFlags { get; }

        bool? MaxIndex { get; set; }

        string TabName { get; set; }

        EditionFlagsEnum HideInEdition { get; set; }
    }
}
