/*
 * Presents the Ribbon's map mini toolbar as a UI group. It lists, adds and removes controls in the
 * toolbar's Controls list, creating the toolbar and list when they are needed. A delta save copies
 * the controls that GetChildrenToSave picks into the delta Ribbon's toolbar.
 */
using System;
using System.Linq;
using System.Collections.Generic;

namespace CynoDor.Gis.MapInfo64.Serializer
{
  public class MiMiniToolbarUiGroup : MiUiGroup
  {
    public MiMiniToolbarUiGroup(Ribbon xml) : base(xml)
    {
    }
    public override IEnumerable<IMiXml> Children
    {
      get
      {
        if (Xml.MapMiniToolBar == null)
        {
          // A temporary empty list when the Ribbon has no toolbar; it is not stored on the Ribbon.
          return new List<IMiXml>();
        }
        return Xml.MapMiniToolBar.Children;
      }
    }
    public override string NodeInfo
    {
      get
      {
        if (String.IsNullOrEmpty(this.Header))
        {
          return String.Format("({0})", "MiniToolbar");
        }
        return this.Header;
      }
    }

    public override void AddChild(IMiXml xml)
    {
      // Items that are not a Control are ignored by all three checks; the toolbar and its list are
      // created on demand, and a control already present is not added again.
      if ((xml is Control) && Xml.MapMiniToolBar == null)
      {
        Xml.MapMiniToolBar = new MiniToolbar();
      }
      if ((xml is Control) && Xml.MapMiniToolBar.Controls == null)
      {
        Xml.MapMiniToolBar.Controls = new List<Control>();
      }
      if ((xml is Control) && !Xml.MapMiniToolBar.Controls.Contains(xml as Control))
      {
        Xml.MapMiniToolBar.Controls.Add(xml as Control);
      }
    }

    public override void RemoveChild(IMiXml xml)
    {
      // Expects the toolbar and its Controls list to exist already.
      Xml.MapMiniToolBar.Controls.Remove(xml as Control);
    }

    public override void RemoveChild(string name, string application)
    {
      // Only the first control matching both Name and Application is removed.
      Control control = Xml.MapMiniToolBar.Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
      if (control != null)
      {
        Xml.MapMiniToolBar.Controls.Remove(control);
      }
    }

    public override void SaveDelta(Ribbon deltaRibbonXml, string addInName)
    {
      List<IMiXml> children = base.GetChildrenToSave(this.Children, addInName);
      // The toolbar and list in the delta Ribbon are created only when there are controls to save.
      if (children.Count > 0)
      {
        if (deltaRibbonXml.MapMiniToolBar == null)
        {
          deltaRibbonXml.MapMiniToolBar = new MiniToolbar();
        }
        if (deltaRibbonXml.MapMiniToolBar.Controls == null)
        {
          deltaRibbonXml.MapMiniToolBar.Controls = new List<Control>();
        }
        foreach (IMiXml xml in children)
        {
          deltaRibbonXml.MapMiniToolBar.Controls.Add(xml as Control);
        }
      }
    }
  }
}
