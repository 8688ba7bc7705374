/*
 * Maps the map mini toolbar of a Ribbon to a UI group whose children are the toolbar's controls.
 * AddChild builds the MiniToolbar and its Controls list on demand, while the removal methods edit
 * that list and expect it to be there. SaveDelta writes the controls that GetChildrenToSave picks
 * for one add-in into a delta Ribbon, creating the toolbar there only when there is at least one
 * control.
 */
using System.Collections.Generic;
using System.Linq;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    public class MiMiniToolbarUiGroup : MiUiGroup
    {
        public MiMiniToolbarUiGroup(Ribbon xml)
            : base(xml)
        {
        }

        public override IEnumerable<IMiXml> Children
        {
            get
            {
                // No toolbar yields an empty, detached list, so enumerating needs no null check
                // but adding to the result changes nothing.
                if (Xml.MapMiniToolBar == null)
                    return new List<IMiXml>();
                else
                    return this.Xml.MapMiniToolBar.Children;
            }
        }

        public override string NodeInfo
        {
            get
            {
                if (string.IsNullOrEmpty(this.Header))
                    return string.Format("({0})", "MiniToolbar");
                else
                    return this.Header;
            }
        }

        public override void AddChild(IMiXml xml)
        {
            var control = xml as Control;
            // The toolbar and its Controls list are created in separate steps, because a loaded
            // toolbar can exist while its list is still null; input that is not a Control is
            // ignored.
            if (control != null && this.Xml.MapMiniToolBar == null)
                this.Xml.MapMiniToolBar = new MiniToolbar();
            if (control != null && this.Xml.MapMiniToolBar.Controls == null)
                this.Xml.MapMiniToolBar.Controls = new List<Control>();
            // Adding the same control again leaves the list unchanged.
            if (control != null && !this.Xml.MapMiniToolBar.Controls.Contains(control))
                this.Xml.MapMiniToolBar.Controls.Add(control);
        }

        public override void RemoveChild(IMiXml xml)
        {
            this.Xml.MapMiniToolBar.Controls.Remove(xml as Control);
        }

        public override void RemoveChild(string name, string application)
        {
            // Only the first control matching both name and application is removed.
            var control = this.Xml.MapMiniToolBar.Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
            if (control != null)
                this.Xml.MapMiniToolBar.Controls.Remove(control);
        }

        public override void SaveDelta(Ribbon deltaRibbonXml, string addInName)
        {
            var children = GetChildrenToSave(this.Children, addInName);
            if (children.Count > 0)
            {
                if (deltaRibbonXml.MapMiniToolBar == null)
                    deltaRibbonXml.MapMiniToolBar = new MiniToolbar();

                // The delta Ribbon may already hold a toolbar without a list, so one is created
                // before controls are copied in.
                if (deltaRibbonXml.MapMiniToolBar.Controls == null)
                    deltaRibbonXml.MapMiniToolBar.Controls = new List<Control>();

                foreach (var child in children)
                {
                    deltaRibbonXml.MapMiniToolBar.Controls.Add((Control)child);
                }
            }
        }
    }
}
