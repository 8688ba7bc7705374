/*
 * Presents the Ribbon's ContextMenus list as a UI group. It lists, adds and removes ContextMenu
 * items on that list. A delta save copies the menus that GetChildrenToSave picks into the delta
 * Ribbon.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.ComponentModel;

namespace CynoDor.Gis.MapInfo64.Serializer
{
  public class MiContextMenuUiGroup : MiUiGroup
  {
    public MiContextMenuUiGroup(Ribbon xml) : base(xml)
    {
    }
    public override IEnumerable<IMiXml> Children
    {
      get
      {
        if (Xml.ContextMenus == null)
        {
          // A temporary empty list when none exists; it is not stored on the Ribbon.
          return new List<IMiXml>();
        }
        return Xml.ContextMenus;
      }
    }
    [Browsable(false)]
    public override string NodeInfo
    {
      get
      {
        if (String.IsNullOrEmpty(this.Header))
        {
          return String.Format("({0})", "ContextMenu");
        }
        return this.Header;
      }
    }

    public override void AddChild(IMiXml xml)
    {
      // Items that are not a ContextMenu are ignored; the list is created on first use and
      // duplicates are skipped.
      if ((xml is ContextMenu) && Xml.ContextMenus == null)
      {
        Xml.ContextMenus = new List<ContextMenu>();
      }
      if ((xml is ContextMenu) && !Xml.ContextMenus.Contains(xml as ContextMenu))
      {
        Xml.ContextMenus.Add(xml as ContextMenu);
      }
    }

    public override void RemoveChild(IMiXml xml)
    {
      // Expects the ContextMenus list to exist already.
      Xml.ContextMenus.Remove(xml as ContextMenu);
    }

    public override void RemoveChild(string name, string application)
    {
      // Only the first menu matching both Name and Application is removed.
      ContextMenu contextMenu = Xml.ContextMenus.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
      if (contextMenu != null)
      {
        Xml.ContextMenus.Remove(contextMenu);
      }
    }

    public override void SaveDelta(Ribbon deltaRibbonXml, string addInName)
    {
      List<IMiXml> children;
      children = base.GetChildrenToSave(this.Children, addInName);
      if (children.Count > 0)
      {
        // The delta list is created only when there are menus to save.
        if (deltaRibbonXml.ContextMenus == null)
        {
          deltaRibbonXml.ContextMenus = new List<ContextMenu>();
        }
        foreach (IMiXml xml in children)
        {
          deltaRibbonXml.ContextMenus.Add(xml as ContextMenu);
        }
      }
    }
  }
}
