/*
 * Presents the Ribbon's context menus as a UI group whose children are the ContextMenu entries
 * themselves. Adding and removing work on Xml.ContextMenus in place, and SaveDelta copies the
 * entries that GetChildrenToSave picks for one add-in into a delta Ribbon.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    public class MiContextMenuUiGroup : MiUiGroup
    {
        public MiContextMenuUiGroup(Ribbon xml)
            : base(xml)
        {
        }

        public override IEnumerable<IMiXml> Children
        {
            get
            {
                // A missing list yields a new empty list rather than null; it is detached from the
                // Ribbon, so nothing added to it is stored.
                if (Xml.ContextMenus == null)
                    return new List<IMiXml>();
                else
                    return this.Xml.ContextMenus;
            }
        }

        [Browsable(false)]
        public override string NodeInfo
        {
            get
            {
                if (string.IsNullOrEmpty(this.Header))
                    return string.Format("({0})", "ContextMenu");
                else
                    return this.Header;
            }
        }

        public override void AddChild(IMiXml xml)
        {
            var contextMenu = xml as ContextMenu;

            // Only ContextMenu instances are accepted; the list is created on the first one, and
            // Contains keeps an entry from being added twice.
            if (contextMenu != null && this.Xml.ContextMenus == null)
                this.Xml.ContextMenus = new List<ContextMenu>();
            if (contextMenu != null && !this.Xml.ContextMenus.Contains(contextMenu))
                this.Xml.ContextMenus.Add(contextMenu);

        }

        public override void RemoveChild(IMiXml xml)
        {
            // Both removal methods assume the list has already been created, by AddChild or by the
            // loaded XML.
            this.Xml.ContextMenus.Remove(xml as ContextMenu);
        }

        public override void RemoveChild(string name, string application)
        {
            // Name and application must both match; only the first match is removed.
            var child = this.Xml.ContextMenus.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
            if (child != null)
                this.Xml.ContextMenus.Remove(child);
        }

        public override void SaveDelta(Ribbon deltaRibbonXml, string addInName)
        {
            var children = GetChildrenToSave(this.Children, addInName);

            if (children.Count > 0)
            {
                if (deltaRibbonXml.ContextMenus == null)
                    deltaRibbonXml.ContextMenus = new List<ContextMenu>();

                // The foreach casts each child to ContextMenu, so any other type in the list
                // throws InvalidCastException; when nothing is saved, no list is created in the
                // delta.
                foreach (ContextMenu child in children)
                    deltaRibbonXml.ContextMenus.Add(child);
            }
        }
    }
}
