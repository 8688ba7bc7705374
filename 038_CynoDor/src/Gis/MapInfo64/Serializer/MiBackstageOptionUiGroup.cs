/*
 * Exposes the backstage option tab of a Ribbon as a UI group whose children are the tab's
 * controls. Children, AddChild and both RemoveChild overloads read or write Xml.BackStageOptionTab
 * directly, so changes land in the shared Ribbon at once. AddChild creates the tab on first use,
 * and the removal methods expect it to exist already. SaveDelta copies the controls that
 * GetChildrenToSave picks for one add-in into a separate delta Ribbon.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    public class MiBackstageOptionUiGroup : MiUiGroup
    {
        public MiBackstageOptionUiGroup(Ribbon xml)
            : base(xml)
        {
            // The group gets a fixed Name here instead of one read from the XML.
            this.Name = "MiBackstageOptionUiGroup0815";
        }

        [Browsable(false)]
        public override IEnumerable<IMiXml> Children
        {
            get
            {
                // With no tab yet, a fresh empty list is returned so callers can enumerate without
                // a null check; anything added to that list does not reach the Ribbon.
                if (Xml.BackStageOptionTab == null)
                    return new List<IMiXml>();
                else
                    return this.Xml.BackStageOptionTab.Children;
            }
        }

        public override void AddChild(IMiXml xml)
        {
            var control = xml as Control;
            // Input that is not a Control is ignored, since every step is guarded by the cast
            // result; a new tab starts with an empty Controls list.
            if (control != null && this.Xml.BackStageOptionTab == null)
                this.Xml.BackStageOptionTab = new BackStageOptionTab { Controls = new List<Control>() };
            // The Contains check keeps a control from being listed twice when it is added again.
            if (control != null && !this.Xml.BackStageOptionTab.Controls.Contains(control))
                this.Xml.BackStageOptionTab.Controls.Add(control);
        }

        public override void RemoveChild(IMiXml xml)
        {
            this.Xml.BackStageOptionTab.Controls.Remove(xml as Control);
        }

        public override void RemoveChild(string name, string application)
        {
            // Only the first control matching both name and application is removed; with no match
            // nothing changes.
            var control = this.Xml.BackStageOptionTab.Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
            if (control != null)
                this.Xml.BackStageOptionTab.Controls.Remove(control);
        }

        public override string NodeInfo
        {
            get
            {
                if (string.IsNullOrEmpty(this.Header))
                    return string.Format("({0})", "Backstage Option");
                else
                    return this.Header;
            }

        }

        public override void SaveDelta(Ribbon deltaRibbonXml, string addInName)
        {
            var children = GetChildrenToSave(this.Children, addInName);
            // The delta tab and its list are created only when there is something to write, so a
            // delta for an add-in without backstage options gets no tab.
            if (children.Count > 0)
            {
                if (deltaRibbonXml.BackStageOptionTab == null)
                    deltaRibbonXml.BackStageOptionTab = new BackStageOptionTab();

                if (deltaRibbonXml.BackStageOptionTab.Controls == null)
                    deltaRibbonXml.BackStageOptionTab.Controls = new List<Control>();

                foreach (var child in children)
                {
                    deltaRibbonXml.BackStageOptionTab.Controls.Add((Control)child);
                }
            }
        }
    }
}
