/*
 * Represents a ribbon tab for XML serialization, where only the attribute and list properties are
 * written and the many [XmlIgnore] members are kept in memory only. A tab can be built from a
 * SerializerV1.Tab, converting each of its groups with a shared resource list. Through the IMiXml
 * child methods, its Groups list acts as the child collection, with groups matched by name. Clone
 * makes a partial copy whose fields depend on the change state and on MapInfo-related flags.
 */
using CynoDor.Gis.MapInfo64.SerializerV1;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using CynoDor.Gis.MapInfo64.Contracts;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    [XmlRoot]
    public class Tab : BaseControl, IRibbonXml, IMiXml
    {
        [XmlIgnore]
        public StateOfChange ChangingState { get; } = new StateOfChange();

        [XmlIgnore]
        public bool? Enabled { get; set; } = true;

        public Tab()
        {
        }

        /// <summary>
        /// Copies the V1 scalar fields one for one. Groups stays null when the source has none, so
        /// Children then yields nothing and AddChild creates the list on first use.
        /// </summary>
        public Tab(SerializerV1.Tab source, List<Resource> resources)
        {
            Name = source.Name;
            Caption = source.Caption;
            KeyTip = source.KeyTip;
            ToolTipDescription = source.ToolTipDescription;
            ToolTipText = source.ToolTipText;
            ToolTipDisabledText = source.ToolTipDisabledText;
            Application = source.Application;
            Index = source.Index;
            Visible = source.Visible;
            IsContextual = source.IsContextual;
            if (source.Groups is not null)
            {
                Groups = [];
                foreach (SerializerV1.Group group in source.Groups)
                {
                    Groups.Add(new Group(group, resources));
                }
            }
        }

        [XmlIgnore]
        public MiUiGroup UiGroup { get; set; }

        [XmlIgnore]
        public Guid TabId { get; set; }

        [XmlAttribute]
        public string Comment { get; set; }

        [XmlIgnore]
        public bool? IsLarge { get; set; }

        /// <summary>
        /// Holds the raw attribute text that the nullable IsContextual property below parses and
        /// writes.
        /// </summary>
        [XmlAttribute("IsContextual")] public string IsContextualString { get; set; }

        [XmlIgnore]
        public bool? IsContextual
        {
            get
            {
                // A missing or empty attribute means unset (null). Text that bool.Parse does not
                // accept, such as "yes", throws FormatException when read.
                if (string.IsNullOrEmpty(IsContextualString)) return null;
                return bool.Parse(IsContextualString);
            }
            // Setting true or false stores "True" or "False", which bool.Parse reads back. Setting
            // null clears the text, so the ShouldSerialize method below drops the attribute.
            set => IsContextualString = value?.ToString();
        }

        /// <summary>
        /// XmlSerializer calls this by naming convention and writes the IsContextual attribute only
        /// when it returns true.
        /// </summary>
        public bool ShouldSerializeIsContextualString() => IsContextualString.IsNotEmpty();

        [XmlIgnore]
        public bool? Inline { get; set; }

        public List<Group> Groups { get; set; }

        public List<Control> Controls { get; set; }

        [XmlIgnore]
        public string SmallIconName { get; set; }
        [XmlIgnore]
        public string LargeIconName { get; set; }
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
        public int Width { get; set; }
        [XmlIgnore]
        public string Text { get; set; }
        [XmlIgnore]
        public int Height { get; set; }
        [XmlIgnore]
        public Control.RequireFlagsEnum RequireFlags { get; set; }
        /// <summary>
        /// Hides the base Type member, so a tab always reports Unknown and ignores assignments.
        /// </summary>
        [XmlIgnore]
        new public Control.TypeEnum Type { get { return Control.TypeEnum.Unknown; } set { } }

        [XmlIgnore]
        public IEnumerable<IMiXml> Children
        {
            get
            {
                // With no Groups this yields an empty sequence.
                if (Groups is null) yield break;
                else
                    foreach (Group group in Groups)
                    {
                        yield return group;
                    }

            }
        }

        public void AddChild(IMiXml xml)
        {
            if (Groups is null) Groups = [];
            // Ignores anything that is not a Group, and ignores a group whose Name already exists
            // (exact string comparison).
            if (xml is Group group && Groups.All(g => g.Name != group.Name))
            {
                // Group.Index picks the position. With 3 groups, Index 5 appends, Index 3 goes to
                // Insert(3) and also appends, and Index 1 places it second. A negative Index makes
                // Insert throw ArgumentOutOfRangeException.
                if (group.Index > Groups.Count)
                {
                    Groups.Add(group);
                }
                else
                {
                    Groups.Insert(group.Index, group);
                }
            }
        }

        public void RemoveChild(IMiXml xml)
        {
            if (xml is Group group && Groups is not null)
            {
                // If no group matches, FirstOrDefault returns null, Remove(null) finds nothing,
                // and the list is unchanged.
                Groups.Remove(Groups.FirstOrDefault(g => g.Name == group.Name));
            }
        }

        public void ReplaceChild(IMiXml xml)
        {
            // Removing first clears the name match, so AddChild accepts the new group and places
            // it at its own Index instead of keeping the old position.
            RemoveChild(xml);
            AddChild(xml);
        }

        public List<Tab> Tabs
        {
            get; set;
        }

        public void RemoveChild(string name, string application)
        {
            if (Groups is null) return;
            // Matches both name and application through IsEqual, and removes only the first match.
            var child = Groups.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true)); if (child is not null) Groups.Remove(child);
        }

        public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState)
        {
            // Name, Application, Visible, Comment, IsContextual and HideInEdition are always
            // copied. Groups is not copied, so the clone has no children.
            var t = new Tab
            {
                Name = Name,
                Application = Application,
                Visible = Visible,
                Comment = Comment,
                IsContextual = IsContextual,
                HideInEdition = HideInEdition
            };

            // Each gated field is copied when its change flag is set, when the tab is not a
            // MapInfo control, or when it is a MapInfoRT resource under the "MapInfoRT"
            // application. For example, a MapInfo control with no flags set leaves Index at its
            // default.
            if (changingState.Contains(ChangeState.Index) || !IsMapInfoControl || (Application == "MapInfoRT" && IsMapInfoRTresource))
                t.Index = Index;
            if (changingState.Contains(ChangeState.Caption) || !IsMapInfoControl || (Application == "MapInfoRT" && IsMapInfoRTresource))
                t.Caption = Caption;
            if (changingState.Contains(ChangeState.MaxIndex) || !IsMapInfoControl || (Application == "MapInfoRT" && IsMapInfoRTresource))
                t.MaxIndex = MaxIndex;

            // For a MapInfo control outside "MapInfoRT", the copy stops here, so TabId, KeyTip and
            // the tooltip texts keep their defaults.
            if (isMapinfoControl && Application != "MapInfoRT")
                return t;

            // TabId is copied under the Comment change flag, not a flag of its own.
            if (changingState.Contains(ChangeState.Comment) || !IsMapInfoControl || (Application == "MapInfoRT" && IsMapInfoRTresource))
                t.TabId = TabId;
            if (changingState.Contains(ChangeState.KeyTip) || !IsMapInfoControl || (Application == "MapInfoRT" && IsMapInfoRTresource))
                t.KeyTip = KeyTip;
            if (changingState.Contains(ChangeState.ToolTipDescription) || !IsMapInfoControl || (Application == "MapInfoRT" && IsMapInfoRTresource))
                t.ToolTipDescription = ToolTipDescription;
            if (changingState.Contains(ChangeState.ToolTipText) || !IsMapInfoControl || (Application == "MapInfoRT" && IsMapInfoRTresource))
                t.ToolTipText = ToolTipText;
            if (changingState.Contains(ChangeState.ToolTipDisabledText) || !IsMapInfoControl || (Application == "MapInfoRT" && IsMapInfoRTresource))
                t.ToolTipDisabledText = ToolTipDisabledText;

            return t;
        }
    }
}
