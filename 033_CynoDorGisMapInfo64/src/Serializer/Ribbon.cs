/*
 * Loads, saves and edits a ribbon layout stored as XML. XmlSerializer maps the layout to flat Tab,
 * Group and Control lists, and each item names its parent through ParentControlName. The Load
 * overloads read a file, optionally hide excluded or edition-restricted items, and then call
 * MergeChilds. MergeChilds links the flat lists into a tree of tab, group and nested controls.
 * AddChild and its helpers insert items into that tree; when a parent tab or group is missing,
 * they borrow it from MiTabs, which are the tabs parsed from the static MapInfoFileName file. Save
 * writes the XML with an optional license key, then reloads the file to verify it, retrying up to
 * ten times.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using System.Xml.Serialization;
using CynoDor.Gis.MapInfo64.Contracts;
using CynoDor.Gis.MapInfo64.Licensing;
using static CynoDor.Gis.MapInfo64.Ribbon.RibbonBuilder;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    [XmlRoot]
    public class Ribbon : IRibbonXml, IMiXml
    {
        [XmlIgnore]
        public bool? Enabled { get; set; } = true;

        /// <summary>
        /// Status-Änderung des Ribbons
        /// </summary>
        [XmlIgnore]
        public StateOfChange ChangingState { get; } = new StateOfChange();

        #region selfmade properties

        public Ribbon()
        {
        }

        /// <summary>
        /// Converts the older SerializerV1 model. Resources are converted first because the Tab,
        /// Group, Control and BackStageOptionTab constructors receive the new Resources list; if
        /// the source has no resources they get null. Each source list that is null leaves the
        /// matching property null.
        /// </summary>
        public Ribbon(SerializerV1.Ribbon source)
        {
            if (source.Resources != null)
            {
                Resources = new List<Resource>();
                foreach (SerializerV1.Resource sourcer in source.Resources)
                {
                    Resources.Add(new Resource
                        {ResourceId = sourcer.ResourceId, Key = sourcer.Key, Value = sourcer.Value});
                }
            }

            if (source.Tabs != null)
            {
                Tabs = new List<Tab>();
                foreach (SerializerV1.Tab tabs in source.Tabs)
                {
                    Tabs.Add(new Tab(tabs, Resources));
                }
            }

            if (source.Groups != null)
            {
                Groups = new List<Group>();
                foreach (SerializerV1.Group group in source.Groups)
                {
                    Groups.Add(new Group(group, Resources));
                }
            }

            if (source.Controls != null)
            {
                Controls = new List<Control>();
                foreach (SerializerV1.Control control in source.Controls)
                {
                    Controls.Add(new Control(control, Resources));
                }
            }

            if (source.BackStageOptionTab != null)
            {
                BackStageOptionTab = new BackStageOptionTab(source.BackStageOptionTab, Resources);
            }

            if (source.ApplicationInfo != null)
            {
                // ApplicationInfo and RuntimeMapInfo are assigned as the same objects, not
                // converted.
                ApplicationInfo = source.ApplicationInfo;
            }

            if (source.RuntimeMapInfo != null)
            {
                RuntimeMapInfo = source.RuntimeMapInfo;
            }
        }

        /// <summary>
        /// Builds the tree from the flat lists: each group whose ParentControlName matches a tab's
        /// name is appended to that tab, and AddChilds then attaches its controls recursively. A
        /// group that matches no tab is left unattached. A failure is rewrapped with the failing
        /// tab's name so the XML item can be found.
        /// </summary>
        private void MergeChilds()
        {
            foreach (Tab tab in Tabs)
            {
                try
                {
                    foreach (Group group in Groups)
                    {
                        if (group.ParentControlName.IsEqual(tab.Name))
                        {
                            tab.Groups.Add(group);
                            AddChilds(group);
                        }
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception("Error in RibbonControl " + tab.Name.Highlight(), ex);
                }
            }
        }

        /// <summary>
        /// Appends every control whose ParentControlName matches the group and descends into each
        /// one, so controls can nest to any depth. Each level wraps exceptions with its own name,
        /// giving a chain of names down to the failing item.
        /// </summary>
        private void AddChilds(Group parent)
        {
            try
            {
                foreach (Control childControl in Controls)
                {
                    if (childControl.ParentControlName.IsEqual(parent.Name))
                    {
                        parent.Controls.Add(childControl);
                        AddChilds(childControl);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error in RibbonControl " + parent.Name.Highlight(), ex);
            }
        }

        /// <summary>
        /// Same recursion as the group overload, but it starts from a control so menus and
        /// sub-controls collect their children.
        /// </summary>
        private void AddChilds(Control parent)
        {
            try
            {
                foreach (Control childControl in Controls)
                {
                    if (childControl.ParentControlName.IsEqual(parent.Name))
                    {
                        parent.Controls.Add(childControl);
                        AddChilds(childControl);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error in RibbonControl " + parent.Name.Highlight(), ex);
            }
        }

        /// <summary>
        /// Static, so it is shared by every Ribbon. It is set by the four-argument Load and must
        /// point to a readable file before MiTabs is first read.
        /// </summary>
        public static string MapInfoFileName { get; set; }

        [XmlIgnore]
        public MiUiGroup UiGroup { get; set; }

        public List<Tab> Tabs { get; set; }

        public List<Group> Groups { get; set; }

        public List<Control> Controls { get; set; }

        static List<Tab> _miTabs;

        /// <summary>
        /// Parsed lazily from MapInfoFileName with no default namespace and cached. The Add*child
        /// methods set it to null after moving a tab or group from it into Tabs, so the next read
        /// parses a fresh copy instead of sharing objects now owned by this ribbon.
        /// </summary>
        public static List<Tab> MiTabs
        {
            get
            {
                if (_miTabs == null)
                {
                    _miTabs = Deserialize(File.ReadAllText(MapInfoFileName), null).Tabs;
                }

                return _miTabs;
            }
            set { _miTabs = value; }
        }

        public BackStageOptionTab BackStageOptionTab { get; set; }

        public List<ContextMenu> ContextMenus { get; set; }

        public MiniToolbar MapMiniToolBar { get; set; }

        [XmlIgnore]
        public string ToolTipDescription { get; set; }

        [XmlIgnore]
        public string ToolTipText { get; set; }

        [XmlIgnore]
        public string ToolTipDisabledText { get; set; }

        public List<Data> Datas { get; set; }

        public List<Dialog> Dialogs { get; set; }

        public List<Resource> Resources { get; set; }

        public ApplicationInfo ApplicationInfo { get; set; }

        public string VersionRibbonDesigner { get; set; }

        public string VersionMapInfo { get; set; }

        public string VersionResource { get; set; }

        public string CultureMapInfo { get; set; }

        public string LicenseKey { get; set; }

        #endregion

        #region inherited properties

        public string Comment { get; set; }

        public bool? IsLarge { get; set; }

        /// <summary>
        /// Members marked XmlIgnore are neither written by Serialize nor read by Deserialize, so
        /// values set on them do not survive a save and load round trip.
        /// </summary>
        [XmlIgnore]
        public bool? Inline { get; set; }

        [XmlIgnore]
        public bool? IsContextual { get; set; }

        [XmlIgnore]
        public bool? MaxIndex { get; set; }

        [XmlIgnore]
        public string TabName { get; set; }

        public string KeyTip { get; set; }

        [XmlIgnore]
        public string SmallIconName { get; set; }

        [XmlIgnore]
        public string LargeIconName { get; set; }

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

        #endregion

        /// <summary>
        /// Reading creates a license object from LicenseKey on every access, or returns null when
        /// the key is empty. The private setter stores only EncryptedCode, so assigning null clears
        /// the key to an empty string.
        /// </summary>
        [XmlIgnore]
        public RibbonSdkLicense License
        {
            get
            {
                return string.IsNullOrEmpty(LicenseKey) ? null : RibbonSdkLicense.GetLicense(LicenseKey);
            }
            private set
            {
                LicenseKey = value == null ? string.Empty : value.EncryptedCode;
            }
        }

        [XmlIgnore]
        public bool IsMapInfoControl
        {
            // Application always returns "MapInfo" here, so this is true for every Ribbon.
            get { return (Application == "MapInfo" || Application == "MapInfoRT"); }
        }

        [XmlIgnore]
        public Version MapInfoVersion
        {
            // Parses VersionMapInfo, for example "16.0", on each read. System.Version throws when
            // the string is null or not in version form.
            get { return new Version(VersionMapInfo); }
        }

        #region ableitung von Control

        [XmlIgnore]
        public int Index { get; set; }

        [XmlIgnore]
        public Control.TypeEnum Type { get; set; }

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

        #endregion

        /// <summary>
        /// Does nothing when fName is empty. A customerId produces a license whose encrypted code
        /// goes into LicenseKey before serialization; without one, the key is cleared.
        /// </summary>
        public void Save(string fName, string customerId, string addInName, DateTime? validTo, string defaultNamespace = null)
        {
            if (!string.IsNullOrEmpty(fName))
            {
                License = !string.IsNullOrEmpty(customerId)
                    ? RibbonSdkLicense.GetLicense(customerId, addInName, validTo)
                    : null;
                var tryCounter = 0;
                var success = false;
                Exception exception = null;
                // Each attempt writes the file and then reloads it as a check. The result of Load
                // is discarded, and only a thrown exception counts as a failure. Write errors are
                // outside the try block and propagate at once. After ten failed reloads, about ten
                // seconds of waiting in total, the last exception is rethrown.
                while ((!success) & (tryCounter < 10))
                {
                    File.WriteAllText(fName, Serialize(defaultNamespace));
                    try
                    {
                        // This reload also sets the static FileName to addInName.
                        Load(fName, addInName, defaultNamespace);
                        success = true;
                    }
                    catch (Exception e)
                    {
                        Thread.Sleep(1000);
                        tryCounter++;
                        exception = e;
                    }
                }

                if (!success & (exception != null)) throw exception;
            }
        }

        /// <summary>
        /// A null defaultNamespace serializes without a default XML namespace. Unlike the loaders,
        /// this method always uses the given namespace.
        /// </summary>
        public string Serialize(string defaultNamespace)
        {
            using (var writer = new StringWriter())
            {
                var xmlSer = new XmlSerializer(typeof(Ribbon), defaultNamespace);
                xmlSer.Serialize(writer, this);
                return writer.ToString();
            }
        }

        public static Ribbon Load(string xmlString)
        {
            return Deserialize(xmlString);
        }

        /// <summary>
        /// Returns null for a null or empty string. Any parse error is rethrown as "invalid format"
        /// with the original as the inner exception. No namespace is applied, and MergeChilds is
        /// not called, so Tabs contain no groups from this path.
        /// </summary>
        public static Ribbon Deserialize(string xmlString)
        {
            try
            {
                if (!string.IsNullOrEmpty(xmlString))
                {
                    using (var stringReader = new StringReader(xmlString))
                    {
                        // With XmlResolver set to null, no external DTDs or entities are fetched
                        // while reading.
                        using (var xmlTextReader = new XmlTextReader(stringReader) { XmlResolver = null })
                        {
                            var xmlSer = new XmlSerializer(typeof(Ribbon));
                            return (Ribbon)xmlSer.Deserialize(xmlTextReader);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("invalid format", ex);
            }

            return null;
        }

        /// <summary>
        /// Returns an empty Ribbon when the file does not exist. Exclusion runs before MergeChilds,
        /// so hidden items still end up in the tree, just with Visible set to false.
        /// </summary>
        public static Ribbon Load(string fName, string addInName, string defaultNamespace = null, 
            Control.EditionFlagsEnum currentEdition = Control.EditionFlagsEnum.None,
            List<ExcludeControl> excludeList = null)
        {
            FileName = addInName;
            if (!File.Exists(fName))
            {
                return new Ribbon();
            }

            var result = Deserialize(File.ReadAllText(fName), defaultNamespace);
            // Filtering runs when the exclude list has entries or currentEdition is not None. For
            // example, an item with HideInEdition holding two flags is hidden when currentEdition
            // is either of them, because HasFlag checks that every bit of currentEdition is set.
            // An item with HideInEdition None is never hidden by edition.
            if ((excludeList != null && excludeList.Any()) || currentEdition > 0)
            {
                var exbuttons = excludeList?.Select(e => e.ControlName).ToList();
                // Children walks the flat Tabs, Groups and Controls lists, so nested controls are
                // tested by name as well.
                foreach (var current in result.Children)
                {
                    if (exbuttons?.Contains(current.Name) == true ||
                        (currentEdition > 0 && current.HideInEdition > 0 &&
                         current.HideInEdition.HasFlag(currentEdition)))
                        current.Visible = false;
                }
            }
            result.MergeChilds();

            return result;
        }

        /// <summary>
        /// Unlike the other file loader, this sets MapInfoFileName, which MiTabs later needs, and
        /// applies no exclusions or edition filtering.
        /// </summary>
        public static Ribbon Load(string fName, string miName, string addInName, string defaultNamespace)
        {
            FileName = addInName;
            MapInfoFileName = miName;
            if (!File.Exists(fName))
            {
                return new Ribbon();
            }

            var result = Deserialize(File.ReadAllText(fName), defaultNamespace);
            result.MergeChilds();

            return result;
        }

        /// <summary>
        /// The namespaced serializer is used only when the text literally contains
        /// xmlns="&lt;defaultNamespace&gt;". For example, with "urn:x" the text must contain
        /// xmlns="urn:x"; otherwise a plain serializer is used. Parse errors are not wrapped here,
        /// and empty input returns null.
        /// </summary>
        private static Ribbon Deserialize(string xmlString, string defaultNamespace)
        {
            if (!string.IsNullOrEmpty(xmlString))
            {
                using (var stringReader = new StringReader(xmlString))
                {
                    using (var xmlTextReader = new XmlTextReader(stringReader) { XmlResolver = null })
                    {
                        XmlSerializer xmlSer;
                        if (string.IsNullOrEmpty(defaultNamespace) || !xmlString.Contains("xmlns=\"" + defaultNamespace + "\""))
                        {
                            xmlSer = new XmlSerializer(typeof(Ribbon));
                        }
                        else
                        {
                            xmlSer = new XmlSerializer(typeof(Ribbon), defaultNamespace);
                        }
                        return (Ribbon)xmlSer.Deserialize(xmlTextReader);
                    }
                }
            }

            return null;
        }
        #region Interface IMiXml

        public string ParentControlUniqueName { get; set; }

        public string ParentControlType { get; set; }

        [XmlIgnore]
        public string Caption
        {
            // Caption, Visible and Application are fixed values with setters that discard input,
            // so the ribbon root always reads as visible and as belonging to "MapInfo".
            get { return ""; }

            set { }
        }
        
        [XmlIgnore]
        public IEnumerable<IMiXml> Children
        {
            // Yields the flat lists in order: tabs, then groups, then controls. It does not walk
            // the merged tree.
            get
            {
                // With no tabs, the sequence is empty.
                if (Tabs == null)
                {
                    yield break;
                }
                else
                {
                    foreach (Tab tab in Tabs)
                    {
                        yield return tab;
                    }

                    foreach (Group group in Groups)
                    {
                        yield return group;
                    }

                    foreach (Control control in Controls)
                    {
                        yield return control;
                    }
                }
            }
        }

        [XmlIgnore]
        public string Name { get; set; }

        public string ParentControlName { get; set; }

        [XmlIgnore]
        public bool? Visible
        {
            get
            {
                return true;
            }

            set { }
        }

        [XmlIgnore]
        public string Application
        {
            get
            {
                return "MapInfo";
            }

            set { }
        }

        /// <summary>
        /// Returns the RibbonTab with the given name from the list
        /// </summary>
        private Tab GetRibbonTab(string tabname, List<Tab> tabslist)
        {
            return tabslist.FirstOrDefault(t => t.Name.IsEqual(tabname));
        }

        /// <summary>
        /// Returns RibbonGroup from list of RibbonTab groups
        /// </summary>
        private Group GetRibbonGroup(string grpname, Tab tab)
        {
            return tab.Groups.FirstOrDefault(t => t.Name.IsEqual(grpname));
        }

        /// <summary>
        /// Creates Tabs on demand. A Group or Control without ParentControlName is ignored, and so
        /// is any type other than Tab, Group or Control.
        /// </summary>
        public void AddChild(IMiXml xml)
        {
            if (Tabs == null)
                Tabs = new List<Tab>();
            if (xml is Tab tabXml) AddTabchild(tabXml);
            if ((xml is Group) && (xml.ParentControlName != null)) AddGroupchild(xml);
            if ((xml is Control) && (xml.ParentControlName != null)) AddControlchild(xml);
        }

        /// <summary>
        /// A tab whose name matches an existing tab is ignored. Index places the tab: with three
        /// tabs, Index 1 inserts it at position 1, Index 3 appends it through Insert, and Index 5
        /// appends it through Add.
        /// </summary>
        public void AddTabchild(Tab tabXml)
        {
            if (Tabs.Any(t => t.Name.IsEqual(tabXml.Name))) return;
            if (tabXml.Index > Tabs.Count)
            {
                Tabs.Add(tabXml);
            }
            else
            {
                Tabs.Insert(tabXml.Index, tabXml);
            }
        }

        /// <summary>
        /// When the named parent tab is not in Tabs, it is taken from MiTabs, given the group, and
        /// appended. If MiTabs has no such tab either, nothing happens.
        /// </summary>
        public void AddGroupchild(IMiXml groupXml)
        {
            if (!Tabs.Any(t => t.Name.IsEqual(groupXml.ParentControlName)))
            {
                Tab ribTab = GetRibbonTab(groupXml.ParentControlName, MiTabs);
                ribTab?.AddChild(groupXml);
                if (ribTab != null) { Tabs.Add(ribTab); MiTabs = null; }
            }
            else
            {
                // check list of RibbonTab groups
               var ribTab = GetRibbonTab(groupXml.ParentControlName, Tabs);
                if (ribTab != null && !ribTab.Groups.Any(t => t.Name.IsEqual(groupXml.Name)))
                {
                    ribTab.AddChild(groupXml);
                }
                else
                {
                    Group ribgrp = GetRibbonGroup(groupXml.Name, ribTab);
                    ribTab?.RemoveChild(ribgrp as IMiXml);
                    ribTab?.AddChild(groupXml);
                }
            }
        }

        /// <summary>
        /// Despite its name, this mutates: in the first tab that has a group named after the
        /// control's parent, it replaces any control with the same name (remove, then add) or adds
        /// the control, and returns that group. It returns null when no tab has such a group, and
        /// AddControlchild uses that null as its cue.
        /// </summary>
        public Group GetControlGroup(IMiXml controlXml)
        {
            foreach (var tab in Tabs)
            {
                Group ribGrp;
                if ((ribGrp = GetRibbonGroup(controlXml.ParentControlName, tab)).IsNotNull())
                {
                    if (ribGrp.Controls.Any(t => t.Name.IsEqual(controlXml.Name)))
                    {
                        ribGrp.RemoveChild(controlXml);
                        ribGrp.AddChild(controlXml);                     
                    }
                    else
                    {
                        ribGrp.AddChild(controlXml);
                    }
                    return ribGrp;
                }

            }
            return null;
        }

        /// <summary>
        /// Applies the change in a new child group in the ribbon
        /// </summary>
        private Control GetControlXml(string ctrlname, string parentctrlname, Control control, Control ctrlxml)
        {
            foreach(var c in control.Controls)
            {
                if ((control.Controls != null) && (c.Name != parentctrlname))
                {
                    var result = GetControlXml(ctrlname, parentctrlname, c, ctrlxml);
                    if (result != null) return result;

                }
                else if (c.Name == parentctrlname)
                {
                    ctrlxml.AddChild(c);
                    return ctrlxml;
                }
                return ctrlxml;
            }
            return ctrlxml;
        }

        /// <summary>
        /// Get parent control xml from ribbon control object
        /// </summary>
        private Control GetMiControls(Control control, string parentcontrolname)
        {
            foreach (var c in control.Controls)
            {
                if ((c.Controls != null) && (c.Name != parentcontrolname))
                {
                    GetMiControls(c, parentcontrolname);
                }
                else if (c.Name == parentcontrolname)
                {
                    return c;
                }
            }
            return null;
        }

        /// <summary>
        /// Only runs the MiTabs search when no group in Tabs already took the control. Each MapInfo
        /// tab holding a group named after the control's parent is handled. If that tab is not in
        /// Tabs yet, the whole tab is adopted and the control is added to the group. If the tab is
        /// present but lacks the group, the MapInfo group gets the control and is attached to the
        /// tab. If both are present, the existing group gets the control.
        /// </summary>
        public void AddControlchild(IMiXml controlXml)
        {
            if (GetControlGroup(controlXml).IsNull())
            {
                foreach (var miTab in MiTabs)
                {
                    var ribGrp = GetRibbonGroup(controlXml.ParentControlName, miTab);
                    if (ribGrp != null)
                    {
                        if (!Tabs.Any(t => t.Name.IsEqual(miTab.Name)))
                        {
                            Tabs.Add(miTab);
                            miTab.AddChild(ribGrp);
                            ribGrp.AddChild(controlXml);
                            MiTabs = null;
                        }
                        else
                        {
                            var ribtab = GetRibbonTab(miTab.Name, Tabs);
                            var ribsubgrp = GetRibbonGroup(ribGrp.Name, ribtab);
                            if (ribsubgrp.IsNull())
                            {
                                ribGrp.AddChild(controlXml);
                                ribtab.AddChild(ribGrp);
                                MiTabs = null;
                            }
                            else
                            {
                                ribsubgrp.AddChild(controlXml);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Only Tab instances are removed; any other item is ignored.
        /// </summary>
        public void RemoveChild(IMiXml xml)
        {
            if (xml is Tab tab)
            {
                Tabs.Remove(tab);
            }
        }

        /// <summary>
        /// Removes the first tab that matches both name and application.
        /// </summary>
        public void RemoveChild(string name, string application)
        {
            var tab = Tabs.FirstOrDefault(t => t.Name.IsEqual(name) && t.Application.IsEqual(application));
            if (tab != null) Tabs.Remove(tab);
        }

        #endregion

        /// <summary>
        /// Both arguments are ignored; the result is the same as Clone().
        /// </summary>
        public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState)
        {
            return Clone();
        }

        /// <summary>
        /// Shallow copy: Datas, Dialogs and Resources get new lists that hold the same element
        /// objects, and ApplicationInfo is the same instance. Tabs, Groups, Controls, LicenseKey,
        /// the version fields and the other properties are not copied.
        /// </summary>
        public Ribbon Clone()
        {
            var clone = new Ribbon();
            if (Datas != null)
            {
                clone.Datas = new List<Data>();
                clone.Datas.AddRange(Datas);
            }
            if (Dialogs != null)
            {
                clone.Dialogs = new List<Dialog>();
                clone.Dialogs.AddRange(Dialogs);
            }
            if (Resources != null)
            {
                clone.Resources = new List<Resource>();
                clone.Resources.AddRange(Resources);
            }
            if (ApplicationInfo != null)
                clone.ApplicationInfo = ApplicationInfo;
            return clone;
        }

        /// <summary>
        /// Returns the first match in AllControls order, so a nested control wins over a group or
        /// tab with the same name.
        /// </summary>
        public IRibbonXml GetControl(string name)
        {
            return AllControls.FirstOrDefault(c => c.Name.IsEqual(name));
        }

        /// <summary>
        /// Built on first use and cached in _allcontrols. Tabs, groups or controls added afterwards
        /// are missing from it.
        /// </summary>
        [XmlIgnore]
        private IEnumerable<IRibbonXml> AllControls => _allcontrols ?? (_allcontrols = GetControls());
        [XmlIgnore]
        private List<IRibbonXml> _allcontrols;

        public string RuntimeMapInfo { get; set; }

        public static string FileName { get; set; }

        /// <summary>
        /// Post-order walk of the merged tree: each control's descendants come before the control,
        /// a group's controls come before the group, and a tab's groups come before the tab. For
        /// example, tab T with group G holding button B gives B, G, T.
        /// </summary>
        private List<IRibbonXml> GetControls()
        {         
            var ctrls = new List<IRibbonXml>();
            foreach (Tab tab in Tabs)
            {
                foreach (Group grp in tab.Groups)
                {
                    // A control with a null Controls list is added directly; any other control
                    // goes through the recursive overload, which adds it after its descendants.
                    foreach (Control child in grp.Controls)
                    {
                        if (child.Controls != null)
                        {
                            ctrls.AddRange(GetControls(child));
                        }
                        else
                        {
                            ctrls.Add(child);
                        }
                    }

                    ctrls.Add(grp);
                }

                ctrls.Add(tab);
            }

            return ctrls;
        }

        /// <summary>
        /// Same post-order rule for nested controls: leaves first, then the container itself, even
        /// when its Controls list is empty.
        /// </summary>
        private List<IRibbonXml> GetControls(Control control)
        {
            var ctrls = new List<IRibbonXml>();
            foreach (var subcontrol in control.Controls)
            {
                if (subcontrol.Controls != null)
                {
                    ctrls.AddRange(GetControls(subcontrol));
                }
                else
                {
                    ctrls.Add(subcontrol);
                }
            }
            ctrls.Add(control);
            return ctrls;
        }

    }


}
