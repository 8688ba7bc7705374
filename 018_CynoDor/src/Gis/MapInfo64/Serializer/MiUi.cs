/*
 * Combines the four UI groups built over one Ribbon (ribbon bar, backstage, context menus and mini
 * toolbar) into one model. Merge walks another MiUi group by group and matches items by Name. It
 * copies Caption, Visible and IsLarge into existing items, recording each change, and adds items
 * that are new. Save builds a fresh Ribbon, lets every group write its delta into it and has that
 * Ribbon write the file. Any group's property change is re-raised here as a ChangedByUser change.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace CynoDor.Gis.MapInfo64.Serializer
{
  public class MiUi
  {
    private ObservableCollection<MiUiGroup> _UiGroups;

    public MiUi(Ribbon ribbonXml)
    {
      this.RibbonXml = ribbonXml;

      // Asociate MiUIGroups
      this.RibbonBarGroup = new MiRibbonbarUiGroup(ribbonXml);
      this.RibbonBarGroup.PropertyChanged += Group_PropertyChanged;

      this.BackStageGroup = new MiBackstageUiGroup(ribbonXml);
      this.BackStageGroup.PropertyChanged += Group_PropertyChanged;

      this.MenuGroup = new MiContextMenuUiGroup(ribbonXml);
      this.MenuGroup.PropertyChanged += Group_PropertyChanged;

      this.MiniToolbarGroup = new MiMiniToolbarUiGroup(ribbonXml);
      this.MiniToolbarGroup.PropertyChanged += Group_PropertyChanged;

      // Copied by reference at construction; a later assignment to the Ribbon's own properties is
      // not reflected here.
      this.AppInfo = ribbonXml.ApplicationInfo;
      this.Resources = ribbonXml.Resources;
    }

    public Ribbon RibbonXml { get; set; }

    public MiRibbonbarUiGroup RibbonBarGroup { get; set; }
    public MiContextMenuUiGroup MenuGroup { get; set; }
    public MiBackstageUiGroup BackStageGroup { get; set; }
    public MiMiniToolbarUiGroup MiniToolbarGroup { get; set; }
    public ApplicationInfo AppInfo { get; set; }

    public List<Resource> Resources { get; set; }

    /// <summary>
    /// Sammelt alle Uigroups in eine Listbox.
    /// </summary>
    public ObservableCollection<MiUiGroup> UiGroups
    {
      get
      {
        // Built once, in a fixed order: ribbon bar, backstage, context menu, mini toolbar. Merge
        // relies on this order to pair groups by index.
        if (_UiGroups == null)
        {
          _UiGroups = new ObservableCollection<MiUiGroup>();
          _UiGroups.Add(this.RibbonBarGroup);
          _UiGroups.Add(this.BackStageGroup);
          _UiGroups.Add(this.MenuGroup);
          _UiGroups.Add(this.MiniToolbarGroup);
        }
        return _UiGroups;
      }
    }
    /// <summary> Gives the information, if the UI has been changed. </summary>
    public bool ChangedByUser
    {
      get
      {
        // True if any group reports a change; the setter pushes one value to all four groups.
        bool changed = false;
        foreach (MiUiGroup group in this.UiGroups)
        {
          changed |= group.ChangedByUser;
        }
        return changed;
      }
      set
      {
        foreach (MiUiGroup group in this.UiGroups)
        {
          group.ChangedByUser = value;
        }
      }
    }

    #region Merge
    public MiUi Merge(MiUi diff)
    {
      // Groups are paired by index, so diff has to list its groups in the same order.
      for (int i = 0; i < this.UiGroups.Count; i++)
      {
        this.Merge(this.UiGroups[i], diff.UiGroups[i].Children, this.UiGroups[i]);
      }
      // Application info and resources are taken from diff whole, not merged.
      this.AppInfo = diff.AppInfo;
      this.Resources = diff.Resources;
      return this;
    }

    private void Merge(IMiXml newParent, IEnumerable<IMiXml> listToMerge, MiUiGroup uiGroup)
    {
      IEnumerable<IMiXml> oldList = newParent.Children;

      // For schlaufe für alle Instanzen aus listToMerge
      foreach (IMiXml child in listToMerge)
      {
        // Unnamed items cannot be matched or keyed, so they are skipped together with their
        // subtrees.
        if (String.IsNullOrEmpty(child.Name))
        {
          continue;
        }
        child.UiGroup = uiGroup;

        // AllControls is keyed by Name, so the first item registered under a name stays.
        if (!uiGroup.AllControls.ContainsKey(child.Name))
        {
          uiGroup.AllControls.Add(child.Name, child);
        }
        // Matching uses exact, case-sensitive Name equality and looks only among the current
        // parent's children.
        IMiXml itemFromOldList = oldList.Where(m => m.Name == child.Name).FirstOrDefault();
        // Überprüfung ob Instanz in OldList existiert: Ja: Dann schlauf in tiefe / Nein: Hinzufügen
        if (itemFromOldList != null)
        {
          // Überprüfen ob Attribute gleich sind
          if (!String.IsNullOrEmpty(child.Caption) && itemFromOldList.Caption != child.Caption)
          {
            // An empty caption in diff keeps the existing caption; any other difference overwrites
            // it and is recorded.
            itemFromOldList.Caption = child.Caption;
            itemFromOldList.ChangingState.Add(ChangeState.Caption);
          }
          if (itemFromOldList.Visible != child.Visible)
          {
            itemFromOldList.Visible = child.Visible;
            itemFromOldList.ChangingState.Add(ChangeState.Visibility);
          }
          if (itemFromOldList.IsLarge != child.IsLarge)
          {
            itemFromOldList.IsLarge = child.IsLarge;
            itemFromOldList.ChangingState.Add(ChangeState.IsLarge);
          }
        }
        else
        {
          // Add new Instance
          newParent.AddChild(child);
        }
        // Only matched items recurse. A new child is attached with its whole subtree, so its
        // descendants are not registered in AllControls.
        if (itemFromOldList != null)
        {
          // Schlaufe in tiefe
          Merge(itemFromOldList, child.Children, uiGroup);
        }
      }
    }
    #endregion

    #region Save

    public void Save(string fileName, string namespaceName, string customerId, string addInName, DateTime? validTo, 
      string versionRibbonDesigner, ApplicationInfo appinfo, string selectedMIVersion, string selectedMICulture)
    {
      // Name always comes from addInName, and missing fields become empty strings, so the saved
      // info never holds null.
      ApplicationInfo newAppInfo = new ApplicationInfo();
      if (appinfo != null)
      {
        newAppInfo.Name = addInName;
        newAppInfo.Description = appinfo.Description ?? String.Empty;
        newAppInfo.Version = appinfo.Version ?? String.Empty;
        newAppInfo.ImageUri = appinfo.ImageUri ?? String.Empty;
      }
      else
      {
        newAppInfo.Name = addInName;
        newAppInfo.Description = String.Empty;
        newAppInfo.Version = String.Empty;
        newAppInfo.ImageUri = String.Empty;
      }
      Ribbon ribbonXml = new Ribbon();
      // A null version or culture falls back to the values of the Ribbon this MiUi was built from.
      ribbonXml.VersionMapInfo = selectedMIVersion ?? this.RibbonXml.VersionMapInfo;
      ribbonXml.CultureMapInfo = selectedMICulture ?? this.RibbonXml.CultureMapInfo;
      ribbonXml.VersionRibbonDesigner = versionRibbonDesigner;
      ribbonXml.ApplicationInfo = newAppInfo;
      ribbonXml.Resources = this.Resources;

      foreach (MiUiGroup group in UiGroups)
      {
        group.SaveDelta(ribbonXml, addInName);
      }
      ribbonXml.Save(fileName, customerId, addInName, validTo, namespaceName);
    }
    #endregion

    public event PropertyChangedEventHandler PropertyChanged;
    private void Group_PropertyChanged(object sender, PropertyChangedEventArgs e)
    {
      // Any group change is reported as ChangedByUser, whatever property the group named.
      if (PropertyChanged != null)
      {
        PropertyChanged(this, new PropertyChangedEventArgs("ChangedByUser"));
      }
    }
  }
}
