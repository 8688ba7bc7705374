/*
 * Holds the editable model of one Ribbon XML as four UI groups (ribbon bar, backstage, context
 * menus and mini toolbar), all built over the same Ribbon object. Merge lays a second model over
 * this one group by group, matching nodes by name, copying caption, visibility and size and
 * recording each change in ChangingState. Save builds a new Ribbon from the given application info
 * plus each group's SaveDelta output for one add-in, then writes it to a file. Property changes in
 * any group are raised again as a single ChangedByUser notification.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using CynoDor.Gis.MapInfo64.SerializerV2.CynoDor.Gis.MapInfo64.Serializer;


namespace CynoDor.Gis.MapInfo64.Serializer
{
    public class MiUi
    {
        private ObservableCollection<MiUiGroup> _UiGroups;

        public event PropertyChangedEventHandler PropertyChanged;

        #region Constructor

        public MiUi(Ribbon ribbonXml)
        {
            this.RibbonXml = ribbonXml;
            this.RibbonBarGroup = new MiRibbonbarUiGroup(ribbonXml);
            // Subscribing to each group lets Group_PropertyChanged turn any group change into one
            // notification from this object.
            this.RibbonBarGroup.PropertyChanged += Group_PropertyChanged;
            this.BackStageGroup = new MiBackstageUiGroup(ribbonXml);
            this.BackStageGroup.PropertyChanged += Group_PropertyChanged;
            this.MenuGroup = new MiContextMenuUiGroup(ribbonXml);
            this.MenuGroup.PropertyChanged += Group_PropertyChanged;
            this.MiniToolbarGroup = new MiMiniToolbarUiGroup(ribbonXml);
            this.MiniToolbarGroup.PropertyChanged += Group_PropertyChanged;
            // AppInfo and Resources refer to the same instances as the Ribbon until Merge replaces
            // them.
            this.AppInfo = ribbonXml.ApplicationInfo;
            this.Resources = ribbonXml.Resources;
        }

        #endregion

        #region Properties

        public Ribbon RibbonXml { get; set; }

        public MiRibbonbarUiGroup RibbonBarGroup { get; set; }

        public MiContextMenuUiGroup MenuGroup { get; set; }

        public MiBackstageUiGroup BackStageGroup { get; set; }

        public MiMiniToolbarUiGroup MiniToolbarGroup { get; set; }

        public CynoDor.Gis.MapInfo64.SerializerV2.CynoDor.Gis.MapInfo64.Serializer.ApplicationInfo AppInfo { get; set; }

        public List<Resource> Resources { get; set; }

        public ObservableCollection<MiUiGroup> UiGroups
        {
            get
            {
                if (_UiGroups == null)
                {
                    _UiGroups = new ObservableCollection<MiUiGroup>();
                    // This order is fixed because Merge pairs the groups of two models by index,
                    // so both must build the list the same way.
                    _UiGroups.Add(RibbonBarGroup);
                    _UiGroups.Add(BackStageGroup);
                    _UiGroups.Add(MenuGroup);
                    _UiGroups.Add(MiniToolbarGroup);
                }

                return _UiGroups;
            }
        }

        public bool ChangedByUser
        {
            get
            {
                bool changedByUser = false;
                foreach (var group in this.UiGroups)
                {
                    // True as soon as one group is changed; the setter below sets or clears the
                    // flag on all four groups.
                    changedByUser |= group.ChangedByUser;
                }

                return changedByUser;
            }
            set
            {
                foreach (var group in this.UiGroups)
                {
                    group.ChangedByUser = value;
                }
            }
        }
        #endregion


        #region Methods
        public MiUi Merge(MiUi diff)
        {
            for (int i = 0; i < UiGroups.Count; i++)
            {
                // Each group of diff is merged into the group at the same index; since both lists
                // come from UiGroups, index 0 is always the ribbon bar, index 1 the backstage, and
                // so on.
                Merge(UiGroups[i], diff.UiGroups[i].Children, UiGroups[i]);
            }
            // Application info and resources are taken over from diff as a whole, not merged.
            this.AppInfo = diff.AppInfo;
            this.Resources = diff.Resources;

            return this;
        }

        private void Merge(IMiXml newParent, IEnumerable<IMiXml> listToMerge, MiUiGroup uiGroup)
        {
            IEnumerable<IMiXml> list = newParent.Children;

            foreach (IMiXml child in listToMerge)
            {
                // Unnamed children cannot be matched and are skipped together with their whole
                // subtree.
                if (!string.IsNullOrEmpty(child.Name))
                {
                    child.UiGroup = uiGroup;
                    // AllControls keeps the first node seen for a name; later nodes with the same
                    // name are not registered.
                    if (!uiGroup.AllControls.ContainsKey(child.Name))
                        uiGroup.AllControls.Add(child.Name, child);

                    // Matching uses an exact, case-sensitive name comparison and looks only at the
                    // direct children of newParent.
                    var m = list.Where(x => x.Name == child.Name).FirstOrDefault();
                    if (m != null)
                    {
                        // An empty caption in diff keeps the existing one: an existing "Open" with
                        // diff "" stays "Open", while diff "Load" sets "Load" and records Caption.
                        if (!string.IsNullOrEmpty(child.Caption) && m.Caption != child.Caption)
                        {
                            m.Caption = child.Caption;
                            m.ChangingState.Add(ChangeState.Caption);
                        }

                        if (m.Visible != child.Visible)
                        {
                            m.Visible = child.Visible;
                            m.ChangingState.Add(ChangeState.Visibility);
                        }

                        if (m.IsLarge != child.IsLarge)
                        {
                            m.IsLarge = child.IsLarge;
                            m.ChangingState.Add(ChangeState.IsLarge);
                        }
                    }
                    else
                        newParent.AddChild(child);

                    // Only matched nodes are descended into; an unmatched node was passed to
                    // AddChild whole, so its descendants get no UiGroup or AllControls entry here.
                    if (m != null)
                    {
                        Merge(m, child.Children, uiGroup);
                    }
                }
            }
        }

        public void Save(string fileName, string namespaceName, string customerId, string addInName, DateTime? validTo, string versionRibbonDesigner, CynoDor.Gis.MapInfo64.SerializerV2.CynoDor.Gis.MapInfo64.Serializer.ApplicationInfo appinfo, string selectedMIVersion, string selectedMICulture)
        {
            var ai = new CynoDor.Gis.MapInfo64.SerializerV2.CynoDor.Gis.MapInfo64.Serializer.ApplicationInfo();
            // Name is always the add-in name, whatever appinfo holds, and null fields become empty
            // strings in either branch.
            if (appinfo != null)
            {
                ai.Name = addInName;
                ai.Description = appinfo.Description ?? string.Empty;
                ai.Version = appinfo.Version ?? string.Empty;
                ai.ImageUri = appinfo.ImageUri ?? string.Empty;
            }
            else
            {
                ai.Name = addInName;
                ai.Description = string.Empty;
                ai.Version = string.Empty;
                ai.ImageUri = string.Empty;
            }


            // A null selected version or culture falls back to the current Ribbon's value; for
            // example, selectedMIVersion null takes RibbonXml.VersionMapInfo.
            var ribbonXml = new Ribbon()
            {
                VersionMapInfo = (selectedMIVersion ?? this.RibbonXml.VersionMapInfo),
                CultureMapInfo = (selectedMICulture ?? this.RibbonXml.CultureMapInfo),
                VersionRibbonDesigner = versionRibbonDesigner,
                ApplicationInfo = ai,
                Resources = this.Resources,
            };

            // Each group adds only its part for addInName to the new Ribbon, so the file holds a
            // delta rather than a copy of RibbonXml.
            foreach (var uiGroup in UiGroups)
            {
                uiGroup.SaveDelta(ribbonXml, addInName);
            }

            ribbonXml.Save(fileName, customerId, addInName, validTo, namespaceName);
        }

        private void Group_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The event always names ChangedByUser, whichever group property changed, and reports
            // this object as sender.
            if (this.PropertyChanged != null)
                this.PropertyChanged(this, new PropertyChangedEventArgs("ChangedByUser"));
        }
        #endregion
    }
}
