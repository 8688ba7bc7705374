/*
 * Models one MapInfo control for XmlSerializer. Most settings become XML attributes, and
 * ShouldSerialize methods keep default or empty values out of the output. Nested controls, groups
 * and tabs become child elements. Tri-state flags are held as strings, so an absent attribute
 * stays null. Requirement settings live in nullable backing fields, so an unset value can be told
 * apart from an explicit None. A control can be built from a SerializerV1.Control, copied for
 * display with Clone, or made by the static Create methods with paired small and large icon names.
 */
using CynoDor.Gis.MapInfo64.Contracts;
using CynoDor.Gis.MapInfo64.SerializerV1;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    /// <summary>
    /// 'Class' representing the Mapinfo .XML 'control' object.
    /// Extended and enhanced with attribues/decorators that assist in serialization
    /// and deserialization of the control object.
    /// </summary>
    [XmlRoot]
    public class Control : BaseControl, IRibbonXml, IMiXml
    {
        /// <summary>
        /// Not written to XML; defaults to true for every new instance, including those built by
        /// the V1 constructor, Clone and the Create helpers.
        /// </summary>
        [XmlIgnore]
        public bool ModifyExistingControl { get; set; } = true;

        /// <summary>
        /// Get-only and created once per instance, so each control keeps its own change-tracking
        /// object for its whole life; Clone does not copy it.
        /// </summary>
        [XmlIgnore] public StateOfChange ChangingState { get; } = new StateOfChange();
        [XmlAttribute]
        public string KeyGesture { get; set; } = "";

        /// <summary>
        /// All is its own bit (1 &lt;&lt; 8 = 256), not the union of Read, Edit, City and Project,
        /// so a value built as Read | Edit | City | Project equals 15 and does not contain All.
        /// </summary>
        [Flags]
        public enum EditionFlagsEnum
        {
            None = 0,
            Read = 1 << 0,
            Edit = 1 << 1,
            City = 1 << 2,
            Project = 1 << 3,
            All = 1 << 8,
        }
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
            FrontMap
        }

        /// <summary>
        /// XmlSerializer calls a public ShouldSerialize{Property} method to decide whether to write
        /// that attribute; with the default empty KeyGesture this returns false and no KeyGesture
        /// attribute is written.
        /// </summary>
        public bool ShouldSerializeKeyGesture()
        {
            return KeyGesture.IsNotEmpty();
        }

        [XmlAttribute]
        public int CommandId { get; set; }

        /// <summary>
        /// A zero CommandId, the int default, is left out of the XML.
        /// </summary>
        public bool ShouldSerializeCommandId()
        {
            return CommandId != 0;
        }

        [XmlIgnore]
        public bool IsMenuIconBarEnabled { get; set; } = true;

        [XmlIgnore]
        public bool IsManipulationEnabled { get; set; } = true;

        /// <summary>
        /// ExpandWidth, ExpandHeight, ItemWidth and ItemHeight are in-memory layout sizes with
        /// fixed defaults (575 x 345 and 180 x 40); they never reach the XML.
        /// </summary>
        [XmlIgnore]
        public double ExpandWidth { get; set; } = 575d;

        [XmlIgnore]
        public double ExpandHeight { get; set; } = 345d;

        [XmlIgnore]
        public double ItemWidth { get; set; } = 180d;

        [XmlIgnore]
        public double ItemHeight { get; set; } = 40d;

        [XmlAttribute]
        public string Calling { get; set; }

        [XmlAttribute]
        public string CallingParameters { get; set; }

        [XmlAttribute]
        public string RunCommand { get; set; }

        [XmlAttribute]
        public string Cursor { get; set; }

        public bool ShouldSerializeCursor()
        {
            return Cursor.IsNotEmpty();
        }

        /// <summary>
        /// Not serialized, so only the Cursor attribute round-trips; this value lives only in
        /// memory.
        /// </summary>
        [XmlIgnore]
        public string OriginalCursor { get; set; }

        [XmlAttribute("CursorDLL")]
        public string CursorDll { get; set; }

        public bool ShouldSerializeCursorDll()
        {
            return CursorDll.IsNotEmpty();
        }

        [XmlAttribute]
        public int DrawMode { get; set; }

        public bool ShouldSerializeDrawMode()
        {
            return DrawMode != 0;
        }

        [XmlAttribute]
        public TypeEnum Type { get; set; }

        [XmlAttribute("IsToggle")]
        public string IsToggleString { get; set; }

        /// <summary>
        /// Written only when IsToggle is true: a string of "False" or null leaves the attribute
        /// out, so a reader sees an absent IsToggle the same as false.
        /// </summary>
        public bool ShouldSerializeIsToggleString()
        {
            return IsToggle == true;
        }

        [XmlIgnore]
        public bool? IsToggle
        {
            // The XML attribute is a string because XmlSerializer cannot write a nullable bool as
            // an attribute; null or "" maps to null, and bool.Parse accepts only "True" or "False"
            // (case-insensitive) and throws FormatException on anything else.
            get => string.IsNullOrEmpty(IsToggleString) ? (bool?)null : bool.Parse(IsToggleString);
            // bool.ToString writes "True" or "False", so values set through this property always
            // parse back; assigning null clears the attribute text.
            set => IsToggleString = value.HasValue ? value.ToString() : null;
        }

        [XmlAttribute("IsSelected")]
        public string IsSelectedString { get; set; }

        public bool ShouldSerializeIsSelectedString()
        {
            return IsSelected == true;
        }

        [XmlIgnore]
        public bool? IsSelected
        {
            get => string.IsNullOrEmpty(IsSelectedString) ? (bool?)null : bool.Parse(IsSelectedString);
            set => IsSelectedString = value.HasValue ? value.ToString() : null;
        }

        [XmlAttribute("Enabled")]
        public string EnabledString { get; set; }

        /// <summary>
        /// Inverted compared with IsToggle and IsSelected: the attribute is written only when
        /// Enabled is false, so true and unset both leave it out and the control reads as enabled
        /// by default.
        /// </summary>
        public bool ShouldSerializeEnabledString()
        {
            return Enabled == false;
        }

        [XmlIgnore]
        public bool? Enabled
        {
            get => string.IsNullOrEmpty(EnabledString) ? (bool?)null : bool.Parse(EnabledString);
            set => EnabledString = value.HasValue ? value.ToString() : null;
        }

        [XmlAttribute("ModifierKeys")]
        public string ModifierKeysString { get; set; }

        public bool ShouldSerializeModifierKeysString()
        {
            return ModifierKeysString.IsNotEmpty();
        }

        [XmlIgnore]
        public bool? ModifierKeys
        {
            // Same string-backed tri-state pattern as IsToggle, so a hand-edited ModifierKeys
            // attribute that is not "True" or "False" makes this getter throw.
            get => string.IsNullOrEmpty(ModifierKeysString) ? (bool?)null : bool.Parse(ModifierKeysString);
            set => ModifierKeysString = value.HasValue ? value.ToString() : null;
        }

        [XmlAttribute("IsLarge")]
        public string IsLargeString { get; set; }

        [XmlIgnore]
        public bool? IsLarge
        {
            get => string.IsNullOrEmpty(IsLargeString) ? (bool?)null : bool.Parse(IsLargeString);
            set => IsLargeString = value.HasValue ? value.ToString() : null;
        }

        [XmlIgnore]
        public bool HasIsLarge
        {
            get
            {
                // Only these five kinds report no large-icon option; every other TypeEnum value,
                // including NotSet and Unknown, returns true.
                return !(Type == TypeEnum.RibbonMenuItem ||
                    Type == TypeEnum.MenuItemSeparator ||
                    Type == TypeEnum.DropDownMenuGroup ||
                    Type == TypeEnum.ContextMenuItem ||
                    Type == TypeEnum.ContextMenuSeparator);
            }
        }

        [XmlAttribute("Inline")]
        public string IsInlineString { get; set; }

        public bool ShouldSerializeInLineString()
        {
            return IsInlineString.IsNotEmpty();
        }

        [XmlIgnore]
        public bool? Inline
        {
            get => string.IsNullOrEmpty(IsInlineString) ? (bool?)null : bool.Parse(IsInlineString);
            set => IsInlineString = value.HasValue ? value.ToString() : null;
        }

        /// <summary>
        /// Assume the file types of icons and corresponding images are the same as the control.
        /// ie. If a control uses a PNG it's icon and images also end with .PNG
        /// </summary>
        [XmlAttribute]
        public string SmallIconName { get; set; }

        [XmlAttribute]
        public string LargeIconName { get; set; }

        [XmlAttribute("IconDLL")]
        public string IconDll { get; set; }

        /// <summary>
        /// IconDll, CursorDll and Cursor are written only when their text is not empty, keeping
        /// empty DLL attributes out of the XML.
        /// </summary>
        public bool ShouldSerializeIconDll()
        {
            return IconDll.IsNotEmpty();
        }

        [XmlAttribute]
        public int HelpId { get; set; }

        public bool ShouldSerializeHelpId()
        {
            // HelpId is written only when positive, so both 0 and negative ids are dropped; Width
            // and Height below follow the same rule.
            return HelpId > 0;
        }

        /// <summary>
        /// Groups, Controls and Tabs have no Xml attribute, so XmlSerializer writes them as child
        /// elements, and a null list writes nothing.
        /// </summary>
        public List<Group> Groups { get; set; }

        public List<Control> Controls { get; set; }

        [XmlAttribute]
        public OrientationEnum Orientation { get; set; }

        public bool ShouldSerializeOrientation()
        {
            return Orientation != OrientationEnum.None;
        }

        [XmlAttribute]
        public string Comment { get; set; }

        [XmlAttribute]
        public int Width { get; set; }

        public bool ShouldSerializeWidth()
        {
            return Width > 0;
        }

        [XmlAttribute]
        public string Text { get; set; }

        [XmlAttribute]
        public int Height { get; set; }

        public bool ShouldSerializeHeight()
        {
            return Height > 0;
        }

        [XmlIgnore]
        public string Tag { get; set; }

        /// <summary>
        /// _requires keeps the combined Requires choice as it was set; the nullable fields below
        /// keep each single requirement, where null means never set and differs from an explicit
        /// None.
        /// </summary>
        private RequiresEnum _requires = RequiresEnum.None;

        [XmlIgnore]
        private FrontWindowEnum? _requiresFrontWindow;

        [XmlIgnore]
        private BoolEnum? _requiresReadOnly;

        [XmlIgnore]
        private BoolEnum? _requiresSelection;

        [XmlIgnore]
        private BoolEnum? _requiresWritable;

        [XmlIgnore]
        private BoolEnum? _requiresEditable;

        [XmlIgnore]
        private BoolEnum? _requiresMappable;

        [XmlAttribute]
        public RequiresEnum Requires
        {
            get => _requires;
            set
            {
                // Assigning a value also sets the matching single requirements, but assigning None
                // or another value later does not clear requirements set earlier, so a maintainer
                // changing Requires must reset the individual properties too.
                _requires = value;

                switch (value)
                {
                    case RequiresEnum.FrontMap:
                        RequiresFrontWindow = FrontWindowEnum.Map;
                        break;
                    case RequiresEnum.LayerEditable:
                        RequiresEditable = BoolEnum.True;
                        break;
                    case RequiresEnum.Selection:
                        RequiresSelection = BoolEnum.True;
                        break;
                    case RequiresEnum.SelectionEditable:
                        // SelectionEditable sets both flags, so RequireFlags then yields Selection
                        // | Editable = 8 | 1 = 9.
                        RequiresSelection = BoolEnum.True;
                        RequiresEditable = BoolEnum.True;
                        break;
                }
            }
        }
        public bool ShouldSerializeRequires()
        {
            // Uses the stored _requires only, so a control whose requirements were set one by one,
            // such as by the V1 constructor, writes no Requires attribute, only the individual
            // Requires* attributes.
            return _requires != RequiresEnum.None;
        }

        [XmlIgnore]
        public RequireFlagsEnum RequireFlags
        {
            get
            {
                // Builds the flags from the current property values, not from Requires; for
                // example, RequiresFrontWindow = Map plus RequiresTable = "T" gives FrontWindowMap
                // | Table = 128 + 16 = 144. RequiresWritable and a False value of any BoolEnum add
                // no flag.
                var requireFlags = RequireFlagsEnum.None;
                if (RequiresEditable == BoolEnum.True)
                    requireFlags |= RequireFlagsEnum.Editable;
                if (RequiresMappable == BoolEnum.True)
                    requireFlags |= RequireFlagsEnum.Mappable;
                if (RequiresReadOnly == BoolEnum.True)
                    requireFlags |= RequireFlagsEnum.ReadOnly;
                if (RequiresSelection == BoolEnum.True)
                    requireFlags |= RequireFlagsEnum.Selection;
                if (!string.IsNullOrEmpty(RequiresTable))
                    requireFlags |= RequireFlagsEnum.Table;
                if (RequiresFrontWindow == FrontWindowEnum.Browser)
                    requireFlags |= RequireFlagsEnum.FrontWindowBrowser;
                if (RequiresFrontWindow == FrontWindowEnum.Layout)
                    requireFlags |= RequireFlagsEnum.FrontWindowLayout;
                if (RequiresFrontWindow == FrontWindowEnum.Map)
                    requireFlags |= RequireFlagsEnum.FrontWindowMap;
                return requireFlags;
            }
        }

        [XmlAttribute]
        public FrontWindowEnum RequiresFrontWindow
        {
            // An unset front-window requirement reads as None, so
            // ShouldSerializeRequiresFrontWindow returns false and the attribute is omitted.
            get => _requiresFrontWindow.GetValueOrDefault(FrontWindowEnum.None);
            set => _requiresFrontWindow = value;
        }

        public bool ShouldSerializeRequiresFrontWindow()
        {
            return RequiresFrontWindow != FrontWindowEnum.None;
        }

        [XmlAttribute]
        public BoolEnum RequiresReadOnly
        {
            get => _requiresReadOnly.GetValueOrDefault(BoolEnum.None);
            set => _requiresReadOnly = value;
        }

        public bool ShouldSerializeRequiresReadOnly()
        {
            return RequiresReadOnly != BoolEnum.None;
        }

        [XmlAttribute]
        public BoolEnum RequiresSelection
        {
            get => _requiresSelection.GetValueOrDefault(BoolEnum.None);
            set => _requiresSelection = value;
        }

        public bool ShouldSerializeRequiresSelection()
        {
            return RequiresSelection != BoolEnum.None;
        }

        [XmlAttribute]
        public BoolEnum RequiresWritable
        {
            get => _requiresWritable.GetValueOrDefault(BoolEnum.None);
            set => _requiresWritable = value;
        }

        public bool ShouldSerializeRequiresWritable()
        {
            return RequiresWritable != BoolEnum.None;
        }

        [XmlAttribute]
        public BoolEnum RequiresEditable
        {
            get => _requiresEditable.GetValueOrDefault(BoolEnum.None);
            set => _requiresEditable = value;
        }

        public bool ShouldSerializeRequiresEditable()
        {
            return RequiresEditable != BoolEnum.None;
        }

        [XmlAttribute]
        public BoolEnum RequiresMappable
        {
            get => _requiresMappable.GetValueOrDefault(BoolEnum.None);
            set => _requiresMappable = value;
        }

        public bool ShouldSerializeRequiresMappable()
        {
            return RequiresMappable != BoolEnum.None;
        }

        /// <summary>
        /// Left out both by the DefaultValue(null) check and by ShouldSerializeRequiresTable, so an
        /// empty string is omitted as well.
        /// </summary>
        [XmlAttribute, DefaultValue(null)]
        public string RequiresTable { get; set; } = null;

        public bool ShouldSerializeRequiresTable()
        {
            return RequiresTable.IsNotEmpty();
        }

        [Flags]
        public enum RequireFlagsEnum
        {
            None = 0,
            Editable = 1 << 0,
            Mappable = 1 << 1,
            ReadOnly = 1 << 2,
            Selection = 1 << 3,
            Table = 1 << 4,
            FrontWindowBrowser = 1 << 5,
            FrontWindowLayout = 1 << 6,
            FrontWindowMap = 1 << 7,
        }

        /// <summary>
        /// None is 0, so default(BoolEnum) and an unset backing field both read as None; True is 2
        /// and False is 1, which is why RequireFlags compares against True rather than testing for
        /// a nonzero value.
        /// </summary>
        public enum BoolEnum
        {
            [XmlEnum]
            None = 0,
            [XmlEnum]
            True = 2,
            [XmlEnum]
            False = 1,
        }

        public bool HasRequirements
        {
            get
            {
                // Tests the nullable fields, so any requirement assigned even as BoolEnum.None
                // counts, and RequiresTable counts whenever it is not null, including an empty
                // string; RequiresReadOnly is not part of this test. The V1 constructor sets
                // RequiresTable to string.Empty, so every control it builds reports true here.
                return _requiresEditable != null ||
                       RequiresFrontWindow != FrontWindowEnum.None ||
                       _requiresMappable != null ||
                       _requiresWritable != null ||
                       _requiresSelection != null ||
                       RequiresTable != null;
            }
        }

        /// <summary>
        /// Parameterless constructor needed by XmlSerializer to create instances during
        /// deserialization.
        /// </summary>
        public Control()
        {
        }

        /// <summary>
        /// Method to create a minimal Control XML.
        /// </summary>
        /// <param name="source">SerializerV1.Control source.</param>
        public Control(SerializerV1.Control source, List<Resource> resources)
        {
            Index = source.Index;
            MaxIndex = source.MaxIndex;
            Inline = source.Inline;

            Name = source.Name;
            Caption = source.Caption;
            KeyTip = source.KeyTip;
            ParentControlName = source.ParentControlName;

            KeyGesture = source.KeyGesture;
            CommandId = source.CommandId;
            Calling = source.Calling;
            Cursor = source.Cursor;
            CursorDll = source.CursorDLL;
            DrawMode = source.DrawMode;
            Type = source.Type;

            // IsToggle and IsSelected are forced to false instead of copied, so their attributes
            // are never written for converted controls.
            IsToggle = false;
            IsSelected = false;
            Enabled = source.Enabled;
            // A V1 control with no Visible value is treated as visible.
            Visible = source.Visible.GetValueOrDefault(true);
            ModifierKeys = source.ModifierKeys;

            IsLarge = source.IsLarge;
            SmallIconName = source.SmallIconName;
            LargeIconName = source.LargeIconName;
            IconDll = source.IconDLL;

            ToolTipDescription = source.ToolTipDescription;
            ToolTipText = source.ToolTipText;
            ToolTipDisabledText = source.ToolTipDisabledText;

            Application = source.Application;
            HelpId = source.HelpId;

            Orientation = source.Orientation;

            Comment = source.Comment;
            Width = source.Width;

            // Control Access Requirements.
            RequiresSelection = source.Requires == SerializerV1.Control.RequiresEnum.Selection || source.Requires == SerializerV1.Control.RequiresEnum.SelectionEditable
                ? BoolEnum.True
                : BoolEnum.None;

            // Assigned explicitly even when None, which makes the backing fields non-null;
            // HasRequirements then sees these as set.
            RequiresReadOnly = BoolEnum.None;

            RequiresEditable = source.Requires == SerializerV1.Control.RequiresEnum.LayerEditable || source.Requires == SerializerV1.Control.RequiresEnum.SelectionEditable
                ? BoolEnum.True
                : BoolEnum.None;

            RequiresMappable = BoolEnum.None;
            RequiresTable = string.Empty;

            RequiresFrontWindow = source.Requires == SerializerV1.Control.RequiresEnum.FrontMap
                ? FrontWindowEnum.Map
                : FrontWindowEnum.None;

            // A default disabled tooltip is filled in only when the V1 control had none; an
            // existing text is never replaced.
            if (string.IsNullOrEmpty(ToolTipDisabledText))
            {
                // Picks a resource key from the V1 requirement; for example, V1 Selection looks up
                // "DefaultDisabledTextRequiresSelection", and None or any unlisted value keeps the
                // generic "DefaultDisabledText".
                var resKey = "DefaultDisabledText";

                switch (source.Requires)
                {
                    case SerializerV1.Control.RequiresEnum.FrontMap:
                        resKey = "DefaultDisabledTextRequiresFrontMap";
                        break;
                    case SerializerV1.Control.RequiresEnum.LayerEditable:
                        resKey = "DefaultDisabledTextRequiresLayerEditable";
                        break;
                    case SerializerV1.Control.RequiresEnum.Selection:
                        resKey = "DefaultDisabledTextRequiresSelection";
                        break;
                    case SerializerV1.Control.RequiresEnum.SelectionEditable:
                        resKey = "DefaultDisabledTextRequiresSelectionEditable";
                        break;
                }

                // Null resources or no matching key leave p null, so the tooltip stays empty; the
                // key match ignores case, and the first match wins when keys repeat.
                var p = resources?.FirstOrDefault(r => string.Equals(r.Key, resKey, StringComparison.CurrentCultureIgnoreCase));

                if (!string.IsNullOrEmpty(p?.Value))
                {
                    // Tabs are removed and the ends trimmed, so a resource value of "\tNeeds a
                    // map\t " becomes "Needs a map".
                    ToolTipDisabledText = p.Value.Replace("\t", "").Trim();
                }
            }

            // Children are converted recursively with the same resources, so a V1 tree of any
            // depth is copied as a whole; a null V1 list leaves Controls null rather than empty.
            if (source.Controls != null)
            {
                Controls = new List<Control>();

                foreach (var control in source.Controls)
                {
                    Controls.Add(new Control(control, resources));
                }
            }
        }

        public enum TypeEnum
        {
            NotSet,
            [XmlEnum]
            Button,
            [XmlEnum]
            ToolButton,
            [XmlEnum]
            RibbonMenuItem,
            [XmlEnum]
            RibbonButtonPanel,
            [XmlEnum]
            RibbonSeparator,
            [XmlEnum]
            ContextMenuItem,
            [XmlEnum]
            ContextMenuSeparator,
            [XmlEnum]
            MenuItemSeparator,
            [XmlEnum]
            DropDownButton,
            [XmlEnum]
            SplitButton,
            [XmlEnum]
            DropDownMenuGroup,
            [XmlEnum]
            GalleryControl,
            [XmlEnum]
            GalleryItem,
            [XmlEnum]
            GalleryGroup,
            [XmlEnum]
            CustomControl,
            [XmlEnum]
            TextBlock,
            [XmlEnum]
            Image,
            [XmlEnum]
            BackStageTabItem,
            [XmlEnum]
            BackStageButton,
            [XmlEnum]
            BackStageTabSection,
            [XmlEnum]
            BackStageSeparator,
            [XmlEnum]
            StackPanel,
            [XmlEnum]
            Unknown,
            [XmlEnum]
            Backstage,
            [XmlEnum]
            ComboBox,
            [XmlEnum]
            TextBox,
            CheckBox,
            [XmlEnum]
            WrapPanel,
            [XmlEnum]
            RibbonGroup,
            // The Ribbon Designer (050) also names these kinds (its overlay groups and edit controls).
            [XmlEnum]
            OverlayControlGroup,
            [XmlEnum]
            Spinner,
            [XmlEnum]
            EditBox
        }

        public enum FrontWindowEnum
        {
            [XmlEnum]
            None = 0,
            [XmlEnum]
            Map = 1,
            [XmlEnum]
            Browser = 2,
            [XmlEnum]
            Layout = 36
        }

        public enum OrientationEnum
        {
            [XmlEnum]
            None,
            [XmlEnum]
            Horizontal,
            [XmlEnum]
            Vertical
        }
        [XmlIgnore]
        public Guid ControlId
        {
            get;
            set;
        }
        [XmlIgnore]
        public bool? IsContextual
        {
            get;
            set;
        }
        [XmlIgnore]
        public MiUiGroup UiGroup
        {
            get;
            set;
        }
        /// <summary>
        /// Yields lazily over Controls, so a null list gives an empty sequence instead of throwing,
        /// and changing Controls while enumerating affects the ongoing loop.
        /// </summary>
        [XmlIgnore]
        public IEnumerable<IMiXml> Children
        {
            get
            {
                if (Controls == null)
                    yield break;
                else
                    foreach (var child in Controls)
                        yield return child;
            }
        }

        public void AddChild(IMiXml xml)
        {
            // The child list is created on first use, so AddChild also works on a control built
            // without children.
            if (Controls == null)
                Controls = new List<Control>();

            // Anything that is not a Control is ignored, and a child already in the list, by
            // List.Contains equality, is not added twice.
            if (xml is Control child)
                if (!Controls.Contains(child))
                {
                    // The child's Index sets its position: with 3 children, Index 5 appends at the
                    // end and Index 1 inserts at position 1, moving later items down; Index equal
                    // to Count inserts at the end, while a negative Index makes Insert throw
                    // ArgumentOutOfRangeException.
                    if (child.Index > Controls.Count)
                        Controls.Add(child);
                    else
                        Controls.Insert(child.Index, child);
                }
        }

        public void RemoveChild(IMiXml xml)
        {
            // Requires Controls to be non-null; a non-Control argument does nothing.
            if (xml is Control child)
            {
                var originalCount = Controls.Count;
                Controls.Remove(child);
                var postRemovalCount = Controls.Count;

                // When the instance itself was not in the list, the fallback matches by
                // Application followed by Name concatenated, so Application "App" with Name "Btn"
                // matches "AppBtn"; only the first such match is removed.
                if (postRemovalCount == originalCount)
                {
                    var found = Controls.Find(x => x?.Application + x?.Name == xml?.Application + xml?.Name);

                    if (found != null)
                    {
                        Controls.Remove(found);
                    }
                }
            }
        }

        public List<Tab> Tabs { get; set; }

        /// <summary>
        /// Remove child by name and application.
        /// </summary>
        public void RemoveChild(string name, string application)
        {
            // Removes only the first child whose Name and Application both match; Controls must be
            // non-null, and nothing happens when no child matches.
            var child = Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) &&
                                                     c.Application.IsEqual(application, true));
            if (child != null)
            {
                Controls.Remove(child);
            }
        }

        /// <summary>
        /// Clone a control with all the available features for display purposes.
        /// </summary>
        /// <param name="isMapinfoControl">Only enable features availble for MapInfo controls (in Ribbon.XML).</param>
        /// <param name="changingState">Track the new state of the item being cloned.</param>
        /// <returns>GeoControl cloned control.</returns>
        public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState)
        {
            // Start with properties all controls and menus are guaranteed to have.
            var clone = new Control()
            {
                Name = Name,
                Visible = Visible,
                Application = Application,
                Index = Index,
                Type = Type,
                Width = Width,
                IsLarge = IsLarge,
                Inline = Inline,
                ToolTipDescription = ToolTipDescription,
                ToolTipText = ToolTipText,
                ToolTipDisabledText = ToolTipDisabledText,
                KeyGesture = KeyGesture,
                TabName = TabName,
                ParentControlName = ParentControlName,
                Caption = Caption,
                Comment = Comment,
                HideInEdition = HideInEdition,
            };

            // Don't need to add the remaining if only interested in the basics.
            if (isMapinfoControl && Application != "MapInfoRT" && !IsMapInfoRTresource)
                return clone;

            // Add the remaining possible properties.
            clone.ControlId = ControlId;
            clone.KeyTip = KeyTip;
            clone.CommandId = CommandId;
            // Calling is trimmed when copied; a null or empty Calling leaves the clone's Calling
            // null.
            if (!string.IsNullOrEmpty(Calling))
                clone.Calling = Calling.Trim();
            clone.CallingParameters = CallingParameters;
            clone.RunCommand = RunCommand;
            clone.Cursor = Cursor;
            clone.CursorDll = CursorDll;
            clone.DrawMode = DrawMode;
            clone.IsToggle = IsToggle;
            clone.IsSelected = IsSelected;
            clone.Enabled = Enabled;
            clone.ModifierKeys = ModifierKeys;
            clone.SmallIconName = SmallIconName;
            clone.LargeIconName = LargeIconName;
            clone.IconDll = IconDll;
            // Requires is copied first because its setter changes individual requirements; the
            // explicit copies that follow overwrite those changes, so the clone ends up with
            // exactly the source's requirement values.
            clone.Requires = Requires;
            clone.RequiresEditable = RequiresEditable;
            clone.RequiresMappable = RequiresMappable;
            clone.RequiresSelection = RequiresSelection;
            clone.RequiresTable = RequiresTable;
            clone.RequiresReadOnly = RequiresReadOnly;
            clone.RequiresFrontWindow = RequiresFrontWindow;
            clone.HelpId = HelpId;
            clone.Orientation = Orientation;
            clone.MaxIndex = MaxIndex;

            return clone;
        }
        /// <summary>
        /// Create a button of different types.
        /// </summary>
        /// <param name="name">The name of the button.</param>
        /// <param name="caption">The caption of button (display text).</param>
        /// <param name="helpId">The help id of the button (used for mapping to XSHD file).</param>
        /// <param name="iconName">The size of the icons, maintain the consisitency in the extensions.</param>
        /// <param name="iconDll">MapInfo doesn't used this but as an example the DLL for the icon.</param>
        /// <returns></returns>
        public static Control CreateButton(string name, string caption, int helpId, string iconName, string iconDll = "")
        {
            return Create(name, caption, helpId, iconName, iconDll, TypeEnum.Button);
        }

        public static Control CreateToolButton(string name, string caption, int helpId, string iconName, string iconDll = "")
        {
            return Create(name, caption, helpId, iconName, iconDll, TypeEnum.ToolButton);
        }

        public static Control CreateDropDownButton(string name, string caption, int helpId, string iconName, string iconDll = "")
        {
            return Create(name, caption, helpId, iconName, iconDll, TypeEnum.DropDownButton);
        }

        public static Control CreateDropDownMenuGroup(string name, string caption)
        {
            // Menu groups get no help id and no icons; HelpId 0 is not serialized and a null icon
            // name gives null Small and Large names.
            return Create(name, caption, 0, null, null, TypeEnum.DropDownMenuGroup);
        }

        public static Control CreateSplitButton(string name, string caption, int helpId, string iconName, string iconDll = "")
        {
            return Create(name, caption, helpId, iconName, iconDll, TypeEnum.SplitButton);
        }

        public static Control Create(string name, string caption, int helpId, string iconName, string iconDll, TypeEnum type)
        {
            // Derives the pair from one name: "zoom16.png" gives large "zoom32.png" and small
            // "zoom16.png", and "zoom32.png" gives the same pair. Every "16" or "32" in the name
            // is replaced, so "a16b32" becomes large "a32b32" and small "a16b16".
            var iconNameLarge = iconName?.Replace("16", "32");
            var iconNameSmall = iconNameLarge?.Replace("32", "16");

            var returnControl = new Control
            {
                Name = name,
                Caption = caption,
                HelpId = helpId,
                SmallIconName = iconNameSmall,
                LargeIconName = iconNameLarge,
                IconDll = iconDll,
                IsLarge = true,
                Type = type,
                Visible = true,
                Enabled = true,
            };

            // Only container kinds get an empty child list, ready for AddChild; other types keep
            // Controls null and serialize no Controls element.
            if (type == TypeEnum.DropDownButton || type == TypeEnum.DropDownMenuGroup || type == TypeEnum.SplitButton)
            {
                returnControl.Controls = new List<Control>();
            }

            return returnControl;
        }
    }
}
