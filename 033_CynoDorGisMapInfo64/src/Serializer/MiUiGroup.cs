/*
 * Builds the delta ribbon saved for an add-in. GetRibbonData records the original tabs, then
 * SetChildrenToSave walks the ribbon's tab tree and copies clones of the tabs, groups and controls
 * that need saving into the delta. Before a control is added, AddControl looks up its ancestors in
 * a flattened list built lazily from OriginalTabs and cached, and adds clones of those groups,
 * tabs and parent controls ahead of the control. Most of the IMiXml properties are fixed values or
 * marked XmlIgnore. Two small serialization types for resource key/value pairs and control text
 * follow the class.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Media.Imaging;
using CynoDor.Extensions;
using CynoDor.Gis.MapInfo64.Contracts;
using CynoDor.Gis.MapInfo64.Extensions;
using System.Xml.Serialization;
using Control = CynoDor.Gis.MapInfo64.Serializer.Control;

namespace CynoDor.Gis.MapInfo64.Serializer;

/// <summary>
/// Abstract root of the ribbon tree. Derived types supply the children, the cloning and the delta
/// saving. This base class supplies the walk that fills the delta and the ancestor lookups it uses.
/// </summary>
public abstract class MiUiGroup : IMiXml
{
    private bool _changedByUser;
    /// <summary>
    /// Created on first read of AllControls and never reset here. AddTab expects it to map a parent
    /// name to its Tab.
    /// </summary>
    private Dictionary<string, IMiXml> _allControls;
    /// <summary>
    /// Setting ChangedByUser runs its setter, so PropertyChanged is raised, but no handler can be
    /// attached yet at this point.
    /// </summary>
    public MiUiGroup(Ribbon xml)
    {
        ChangedByUser = false;
        Xml = xml;
    }

    /// <summary>
    /// Leaves Xml null. GetRibbonData reads Xml.Tabs, so Xml must be assigned before any save.
    /// </summary>
    public MiUiGroup()
    {
    }

  public abstract IEnumerable<IMiXml> Children { get; }

    public MiUiGroup UiGroup { get; set; }
    [XmlIgnore]
    public string LargeIconName { get; set; }

    public Ribbon Xml { get; set; }

    [XmlIgnore]
    public string SmallIconName { get; set; }

    public event PropertyChangedEventHandler PropertyChanged;

    public string Header => "";

    /// <summary>
    /// Each assignment raises PropertyChanged, even when the value is unchanged.
    /// </summary>
    public bool ChangedByUser
    {
        get => _changedByUser;
        set
        {
            _changedByUser = value;
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(ChangedByUser)));
        }
    }

    public string ParentControlName { get; set; }
    public string ParentControlType { get; set; }
    public StateOfChange ChangingState { get; } = new StateOfChange();

    public string Caption { get; set; }
    /// <summary>
    /// Always reports true, and assignments are discarded.
    /// </summary>
    public bool? Visible
    {
        get => true;
        set { }
    }
    [XmlIgnore]
    public bool? Enabled { get; set; } = true;
    [XmlIgnore]
    public bool? MaxIndex { get; set; } = false;
  public abstract string NodeInfo { get; }
  public abstract void AddChild(IMiXml xml);
  public abstract void RemoveChild(IMiXml xml);
  public abstract void RemoveChild(string name, string application);
  public abstract void SaveDelta(Ribbon deltaRibbonXml, string addInName, bool isSaveAs);
    public BitmapImage TreeIconSource => null;

    /// <summary>
    /// Application is fixed to "MapInfo", so this is always true for a MiUiGroup.
    /// </summary>
    public bool IsMapInfoControl => Application == "MapInfo" || Application == "MapInfoRT";
    public string Name { get; set; }
    public bool? IsLarge { get; set; }
    [XmlIgnore]
    public bool? Inline { get; set; }
    [XmlIgnore]
    public bool? IsContextual { get; set; }
    [XmlAttribute]
    public int Index { get; set; }
    [XmlAttribute]
    public string KeyTip { get; set; }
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
    public string TabName { get; set; }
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
    public Control.RequireFlagsEnum RequireFlags { get; set; }
    /// <summary>
    /// Fixed to "MapInfo", and assignments are discarded. This also makes GetUniqueName return the
    /// plain name when GetParentControls calls it.
    /// </summary>
    public string Application
    {
        get => "MapInfo";
        set { }
    }

  /// <summary>
  /// Set by GetRibbonData. GetControlsList and the tab-based GetParentControlName search this list,
  /// not Xml.Tabs.
  /// </summary>
  public List<Tab> OriginalTabs { get; set; }
  public List<Tab> Tabs { get; set; }
  public List<Group> Groups { get; set; }
  public List<Control> Controls { get; set; }

  public abstract IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState);

  public Dictionary<string, IMiXml> AllControls => _allControls ??= new Dictionary<string, IMiXml>();

  /// <summary>
  /// Decides how MapInfo runtime controls are treated and which flag is passed to Clone throughout
  /// the save.
  /// </summary>
  public bool IsMapInfoRTresource => FileName.IsEqual("MapInfoRT");

  /// <summary>
  /// Reads FileName from the Ribbon type itself, not from the Xml instance.
  /// </summary>
  public string FileName => Ribbon.FileName;

  /// <summary>
  /// Entry point of a save. It must run before anything reads ControlList, because that list is
  /// cached from OriginalTabs on first use.
  /// </summary>
  protected Ribbon GetRibbonData(List<Tab> xmlTabs, string addInName, Ribbon deltaRibbonXml,
        bool isSaveAs)
    {
        OriginalTabs = xmlTabs;
        // The delta's lists are created only when missing, so entries already in a passed-in delta
        // are kept and deduplicated against.
        deltaRibbonXml.Tabs ??= new List<Tab>();
        deltaRibbonXml.Groups ??= new List<Group>();
        deltaRibbonXml.Controls ??= new List<Control>();
        SetChildrenToSave(Xml.Tabs, addInName, deltaRibbonXml, isSaveAs);
        return deltaRibbonXml;
    }


    /// <summary>
    /// Depth-first walk. Each child is handled, then its Children are walked with the child's name
    /// as their parent name. A child that is skipped for saving is still walked, so its descendants
    /// can still be saved.
    /// </summary>
    protected void SetChildrenToSave(IEnumerable<IMiXml> allChildren, string addInName, Ribbon deltaRibbonXml,
        bool isSaveAs,
        string parentControlName = null)
    {
        foreach (var child in allChildren)
        {
            try
            {
                if (child == null)
                    continue;
                // Overwrites any earlier parent name. Top-level tabs get null here.
                child.ParentControlName = parentControlName;
                // A non-MapInfo child with no application, or during Save As one with a different
                // application, is retagged to the add-in. The Application change is recorded,
                // which makes the next check include it.
                if (child.Application != "MapInfo" && child.Application != "MapInfoRT" &&
                    (child.Application == null || !child.Application.IsEqual(addInName) & isSaveAs))
                {
                    child.Application = addInName;
                    child.ChangingState.Add(ChangeState.Application);
                }
                // A child is saved when its change state reports a change, when it is not a
                // MapInfo control, or when it is a MapInfo runtime control and the resource being
                // saved is the runtime one. Unchanged MapInfo controls are otherwise left out.
                if (child.ChangingState.IsChanged | (!child.IsMapInfoControl ||
                                                     (child.IsMapInfoControl &&
                                                      child.IsApplicationMapInfoRuntime() && !IsMapInfoRTresource &&
                                                      child.ChangingState.IsChanged) ||
                                                     (child.IsMapInfoControl && child.IsApplicationMapInfoRuntime() &&
                                                      IsMapInfoRTresource)))
                {
                    // This retag records no change. It also applies when the application already
                    // equals addInName, and during Save As when it differs. Without Save As, a
                    // foreign application is left as it is.
                    if (child.Application != "MapInfo" && child.Application != "MapInfoRT" &&
                        (child.Application == null || child.Application.IsEqual(addInName) ||
                         (!child.Application.IsEqual(addInName) & isSaveAs)))
                    {
                        child.Application = addInName;
                    }
                    if (child is Tab tab)
                    {
                        // The Clone flag is set for MapInfo controls unless the runtime resource
                        // is being saved. In that case only controls passing IsApplicationMapInfo
                        // get it.
                        IRibbonXml tchildXml = tab.Clone((tab.IsMapInfoControl & !IsMapInfoRTresource) ||
                                                         (tab.IsMapInfoControl && tab.IsApplicationMapInfo()), tab.ChangingState);
                        // Tabs are matched by name only. A name already present is not added
                        // again.
                        var t = deltaRibbonXml?.Tabs?.FirstOrDefault(c => c.Name.IsEqual(tchildXml.Name));
                        if (t == null)
                        {
                            deltaRibbonXml?.Tabs.Add((Tab)tchildXml);
                        }
                        else if (t != null && t.IsMapInfoControl)
                        {
                            // Only an existing MapInfo tab takes the newer Visible and Caption. An
                            // existing add-in tab keeps its first values.
                            if (tchildXml.Visible != null && t?.Visible != tchildXml.Visible)
                                t.Visible = tchildXml.Visible;
                            if (t.Caption != tchildXml.Caption)
                                t.Caption = tchildXml.Caption;
                        }

                    }

                    if (child is Group group)
                    {
                        IRibbonXml childXml = group.Clone((group.IsMapInfoControl & !IsMapInfoRTresource)  ||
                                                          (group.IsMapInfoControl && group.IsApplicationMapInfo()),
                            group.ChangingState);
                        // A group reached from a tab already holds the tab name. A group with no
                        // parent name falls back to its own name before AddTab looks it up.
                        if (child != null && child.ParentControlName == null)
                            child.ParentControlName = child.Name;
                        // The parent tab is put into the delta before the group. AllControls must
                        // hold a Tab under the group's parent name, or the cast or the Name access
                        // inside AddTab fails, and the catch below wraps that failure.
                        AddTab(child, deltaRibbonXml);
                        // Groups are matched by name only here, while AddGroup also matches on
                        // Application.
                        var grp = deltaRibbonXml?.Groups.FirstOrDefault(c => c.Name.IsEqual(childXml.Name));
                        if (grp == null)
                        {
                            deltaRibbonXml?.Groups.Add((Group)childXml);
                        }
                    }

                    if (child is Control ctrl)
                    {
                        IRibbonXml ctrlXml = ctrl.Clone((ctrl.IsMapInfoControl & !IsMapInfoRTresource)  ||
                                                        (ctrl.IsMapInfoControl && ctrl.IsApplicationMapInfo()),
                            ctrl.ChangingState);

                        // A control counts as present only when name, parent name and the
                        // IsApplicationMapInfo check all match. Otherwise AddControl runs, and it
                        // adds the control's ancestors first.
                        var existingCtrl =deltaRibbonXml?.Controls.FirstOrDefault(c =>
                            c.Name.IsEqual(ctrlXml.Name) && c.ParentControlName.IsEqual(ctrlXml.ParentControlName) &&
                            c.IsApplicationMapInfo());
                        if (existingCtrl == null)
                        {
                            AddControl(ctrlXml, deltaRibbonXml);
                        }
                    }
                }
                SetChildrenToSave(child.Children, addInName, deltaRibbonXml, isSaveAs, child.Name);
            }
            catch (Exception ex)
            {
                // Recursive calls sit inside this try. A failure deep in the tree is therefore
                // wrapped once per level, for example a control inside a group inside a tab gives
                // three nested exceptions naming control, group and tab.
                throw new Exception($"Error in RibbonControl {child.Name.Highlight()}", ex);
            }
        }
    }

    /// <summary>
    /// Adds a clone of the parent tab, found in AllControls by the child's ParentControlName,
    /// unless a tab with that name is already in the delta.
    /// </summary>
    private void AddTab(IMiXml child, Ribbon deltaRibbonXml)
    {
        // FirstOrDefault on a dictionary returns a default pair with a null Value when no key
        // matches.
        var allControl = AllControls.FirstOrDefault(c => c.Key.IsEqual(child.ParentControlName));

        Tab tabXml = (Tab)allControl.Value;

        if (deltaRibbonXml.Tabs.FirstOrDefault(c => c.Name.IsEqual(tabXml.Name)) == null)
        {
            IRibbonXml parentTabXml = tabXml.Clone((tabXml.IsMapInfoControl & !IsMapInfoRTresource) ||
                                                   (tabXml.IsMapInfoControl && tabXml.IsApplicationMapInfo()),
                tabXml.ChangingState);
            deltaRibbonXml.Tabs?.Add((Tab)parentTabXml);
        }
    }

    /// <summary>
    /// Adds a clone of a group when no group with the same name and Application is in the delta. It
    /// then adds the group's tab, so a group never lands in the delta without a try to add its tab.
    /// </summary>
    private void AddGroup(IMiXml allControl, Ribbon deltaRibbonXml)
    {
        Group grpXml = (Group)allControl;

        if (deltaRibbonXml.Groups.FirstOrDefault(c => c.Name.IsEqual(grpXml.Name) && c.Application.IsEqual(grpXml.Application)) == null)
        {
            IRibbonXml parentGrpXml = grpXml.Clone((grpXml.IsMapInfoControl & !IsMapInfoRTresource)  ||
                                                   (grpXml.IsMapInfoControl && grpXml.Application == "MapInfo"), grpXml.ChangingState);
            // A group with no parent name is given its TabName, which GetControlsList filled in,
            // so AddTab can find the tab.
            if (string.IsNullOrEmpty(parentGrpXml.ParentControlName))
                parentGrpXml.ParentControlName = parentGrpXml.TabName;
            deltaRibbonXml.Groups?.Add((Group)parentGrpXml);
            AddTab(parentGrpXml, deltaRibbonXml);
        }
    }

    /// <summary>
    /// Adds a control after first adding what its parent name points to. The parent's own ancestors
    /// are added recursively, so the delta receives them outermost first.
    /// </summary>
    private void AddControl(IMiXml controlXml, Ribbon deltaRibbonXml)
    {
        if (controlXml.Name == null)
            return;
        var controlChildXml = controlXml.Clone((controlXml.IsMapInfoControl & !IsMapInfoRTresource)  ||
                                                        (controlXml.IsMapInfoControl && controlXml.Application == "MapInfo"),
            controlXml.ChangingState);
        // The ancestors come from ControlList, the flattened OriginalTabs, not from the tree being
        // saved. More than one entry can share the name.
        var parentControls = GetParentControls(controlChildXml.ParentControlName);
        foreach (BaseControl baseControl in parentControls)
        {
            if (string.IsNullOrEmpty(baseControl.ParentControlName) && baseControl is Group)
            {
                baseControl.ParentControlName = baseControl.TabName;
            }

            // A control with no parent name has it looked up in OriginalTabs. The result is the
            // nearest enclosing control or group name, or null when it is not found.
            if (string.IsNullOrEmpty(baseControl.ParentControlName) && baseControl is Control baseCtrl)
            {
                baseCtrl.ParentControlName = GetParentControlName(baseCtrl.TabName, baseCtrl);
            }

            // A group ends the climb. AddGroup also pulls in its tab.
            if (baseControl is Group grp)
            {
                AddGroup(grp, deltaRibbonXml);

                continue;
            }

            // A parent control is cloned and fed back into AddControl, which climbs further. The
            // presence check that follows then finds the parent, already added by that recursive
            // call, unless its name is null.
            if (baseControl is Control ctrl)
            {
                var ctrlXmls = (Control)ctrl.Clone((ctrl.IsMapInfoControl & !IsMapInfoRTresource)  ||
                                                   (ctrl.IsMapInfoControl && ctrl.IsApplicationMapInfo()),
                    ctrl.ChangingState);
                AddControl(ctrlXmls, deltaRibbonXml);
                if (deltaRibbonXml.Controls.FirstOrDefault(c =>
                        c.Name == ctrlXmls.Name && c.ParentControlName.IsEqual(ctrlXmls.ParentControlName)) == null &
                    ctrlXmls.Name != null)
                    deltaRibbonXml.Controls?.AddUnique(ctrlXmls);
            }
        }

        // Duplicates are judged by exact name and by parent name. A control already in the delta
        // under another parent is added again.
        if (deltaRibbonXml.Controls.FirstOrDefault(c =>
                c.Name == controlChildXml.Name && c.ParentControlName.IsEqual(controlChildXml.ParentControlName)) ==
            null & controlChildXml.Name != null)
            deltaRibbonXml.Controls?.AddUnique((Control)controlChildXml);
    }

    /// <summary>
    /// Searches every original tab named tabName, depth-first. The first match returns the group
    /// that holds the control directly, or the nearest control that contains it. As a side effect,
    /// a match fills a missing group TabName.
    /// </summary>
    private string GetParentControlName(string tabName, Control ctrl)
    {
        foreach (var tab in from tab in OriginalTabs
                            where tab.Name != null&&tab.Name.IsEqual(tabName)
                            select tab)
          {
            // Null groups or control lists are treated as empty, so partly filled tabs do not
            // throw here.
            foreach (var group in tab?.Groups ?? new List<Group>())
            {
              foreach (var grpCtrl in group?.Controls ?? new List<Control>())
              {
                if (grpCtrl.Name.IsEqual(ctrl.Name))
                {
                  if (group.TabName == null)
                    group.TabName = tabName;
                  return group.Name;
                }

                // When this control is not the one sought, its nested controls are searched with
                // its own name as the candidate parent.
                var ctrlSubItem = GetParentControlName(ctrl, grpCtrl.Controls, grpCtrl.Name);
                if (ctrlSubItem != null)
                  return ctrlSubItem;
              }
            }
        }
        return null;
    }

    /// <summary>
    /// Recursive helper. Given a control list and the name of its owner, it returns that owner's
    /// name if the control is found directly in the list, or the deepest owner found further down.
    /// A null list gives null.
    /// </summary>
    private string GetParentControlName(Control ctrl, List<Control> controls, string parentControlName)
        {
            if (controls == null)
                return null;
            foreach (var subCtrl in controls)
            {
                if (subCtrl.Name.IsEqual(ctrl.Name))
                {
                    return parentControlName;
                }
                var subParentName = GetParentControlName(ctrl, subCtrl.Controls, subCtrl.Name);
                if (subParentName != null)
                    return subParentName;
            }
            return null;
        }

  /// <summary>
  /// Example: app "MyAddIn" and name "Btn" give "MyAddInBtn". App "MapInfo" gives "Btn", or "" when
  /// the name is null.
  /// </summary>
  public string GetUniqueName(string name, string app) => app == "MapInfo" ? name ?? "" : app + name;

  /// <summary>
  /// Matches either the plain name or the application-prefixed one. Returns null only if
  /// ControlList were null, and it never is once read.
  /// </summary>
  public List<BaseControl> GetParentControls(string name) => ControlList?
    .Where(c => c.Name.IsEqual(name) || c.Name.IsEqual(GetUniqueName(name, Application)))
    .ToList();

  private List<BaseControl> _controlList;

  /// <summary>
  /// Cached on first read and not refreshed. If read before OriginalTabs is set, it stays empty for
  /// the life of the instance.
  /// </summary>
  public List<BaseControl> ControlList => _controlList ??= GetControlsList();

  /// <summary>
  /// Flattens OriginalTabs into groups and controls. Each group is followed by its controls, and
  /// nested controls come before the control that holds them. A null OriginalTabs gives an empty
  /// list.
  /// </summary>
  public List<BaseControl> GetControlsList()
  {
    List<BaseControl> controls = new List<BaseControl>();
    if (OriginalTabs == null)
      return controls;
    foreach (var tab in OriginalTabs)
    {
      if (tab?.Groups != null)
      {
        foreach (var group1 in tab.Groups)
        {
          // Group entries get their tab's name, which AddGroup and AddControl later use when a
          // parent name is missing.
          group1.TabName = tab.Name;
          controls.Add(group1);
          controls.AddRange(GetControlsRecursive(group1.Controls, tab.Name));
        }
      }
    }
    return controls;
  }

  /// <summary>
  /// Returns every control at any depth below the given list. All of them are stamped with the same
  /// tabName.
  /// </summary>
  private List<Control> GetControlsRecursive(List<Control> controls, string tabName)
  {
    List<Control> allControls = new List<Control>();

    if (controls == null)
      return allControls;

    foreach (var group in controls)
    {
      // If it has children, recurse first.
      if (group.Controls?.Count > 0)
      {
        allControls.AddRange(GetControlsRecursive(group.Controls, tabName));
      }

      // Add now, whether or not it has children.
      group.TabName = tabName;
      // Takes a copy of the current Cursor as it was when the list was first built.
      group.OriginalCursor = group.Cursor;
      allControls.Add(group);
    }
    return allControls;
  }
}

/// <summary>
/// A key/value pair serialized as XML attributes. ResourceId stays out of the XML.
/// </summary>
[XmlRoot]
public class Resource
{
    [XmlIgnore]
    public System.Guid ResourceId { get; set; }

    [XmlAttribute]
    public string Key { get; set; }

    [XmlAttribute]
    public string Value { get; set; }
}

/// <summary>
/// Plain holder for a control's name, display text, tooltip texts and key gesture. It carries no
/// XML attributes, so the serializer uses its default mapping.
/// </summary>
public class MapInfoControlResource
{
    public string Name { get; set; }
    public string DisplayText { get; set; }
    public string TooltipDescription { get; set; }
    public string ToolTipDisabledText { get; set; }
    public string TooltipText { get; set; }
    public string KeyGesture { get; set; }
}
