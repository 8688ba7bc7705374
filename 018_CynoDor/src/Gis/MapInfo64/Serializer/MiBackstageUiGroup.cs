/*
 * Two UI groups for the backstage area of a Ribbon. MiBackstageUiGroup is a wrapper whose only
 * child is an MiBackstageOptionUiGroup over the same Ribbon, and its add and remove methods do
 * nothing. MiBackstageOptionUiGroup reads and edits the Ribbon's BackStageOptionTab control list.
 * A delta save passes from the wrapper to the option group, which copies the controls that
 * GetChildrenToSave picks into the delta Ribbon.
 */
using System.Linq;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace CynoDor.Gis.MapInfo64.Serializer
{
  public class MiBackstageUiGroup : MiUiGroup
  {
    private MiBackstageOptionUiGroup _Options;
    private List<IMiXml> _Children;
    /// <summary>
    /// Adding Options here runs the lazy getter, so the option group exists from construction and
    /// is the only entry in Children.
    /// </summary>
    public MiBackstageUiGroup(Ribbon xml) : base(xml)
    {
      _Children = new List<IMiXml>();
      _Children.Add(Options);
    }
    public MiBackstageOptionUiGroup Options
    {
      get
      {
        // Created once and reused, so every read returns the instance already held in _Children.
        if (_Options == null)
        {
          _Options = new MiBackstageOptionUiGroup(Xml);
        }
        return _Options;
      }
    }

    [Browsable(false)]
    public override IEnumerable<IMiXml> Children
    {
      get { return _Children; }
    }

    public override void AddChild(IMiXml xml)
    {
      
    }

    public override void RemoveChild(IMiXml xml)
    {
      
    }

    public override void RemoveChild(string name, string application)
    {
      
    }
    
    public override string NodeInfo
    {
      get
      {
        if (String.IsNullOrEmpty(this.Header))
        {
          return String.Format("({0})", "Backstage Option");
        }
        return this.Header;
      }
    }

    public override void SaveDelta(Ribbon deltaRibbonXml, string addInName)
    {
      // Unternodes sollen saven.
      foreach(IMiXml node in Children)
      {
        MiBackstageOptionUiGroup options = node as MiBackstageOptionUiGroup;
        if (options != null)
        {
          options.SaveDelta(deltaRibbonXml, addInName);
        }
      }
    }
  }

  public class MiBackstageOptionUiGroup : MiUiGroup
  {
    public MiBackstageOptionUiGroup(Ribbon xml) : base(xml)
    {
      this.Name = "MiBackstageOptionUiGroup0815";
    }
    [Browsable(false)]
    public override IEnumerable<IMiXml> Children
    {
      get
      {
        if (Xml.BackStageOptionTab == null)
        {
          // Returns a fresh empty list when no tab exists yet, so callers can enumerate without a
          // null check; anything added to that list is not kept.
          return new List<IMiXml>();
        }
        return Xml.BackStageOptionTab.Children;
      }
    }

    public override void AddChild(IMiXml xml)
    {
      // Items that are not a Control are ignored by all three checks. The tab and its list are
      // created on first use, and a control already present is not added twice.
      if ((xml is Control) && Xml.BackStageOptionTab == null)
      {
        Xml.BackStageOptionTab = new BackStageOptionTab();
      }
      if ((xml is Control) && Xml.BackStageOptionTab.Controls == null)
      {
        Xml.BackStageOptionTab.Controls = new List<Control>();
      }
      if ((xml is Control) && !Xml.BackStageOptionTab.Controls.Contains(xml as Control))
      {
        Xml.BackStageOptionTab.Controls.Add(xml as Control);
      }
    }

    public override void RemoveChild(IMiXml xml)
    {
      // Expects the tab and its Controls list to exist already.
      Xml.BackStageOptionTab.Controls.Remove(xml as Control);
    }

    public override void RemoveChild(string name, string application)
    {
      // Matches on both Name and Application through IsEqual; only the first match is removed.
      Control control = Xml.BackStageOptionTab.Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
      if (control != null)
      {
        Xml.BackStageOptionTab.Controls.Remove(control);
      }
    }

    public override string NodeInfo
    {
      get
      {
        if (String.IsNullOrEmpty(this.Header))
        {
          return String.Format("({0})", "Backstage Option");
        }
        return this.Header;
      }
    }

    public override void SaveDelta(Ribbon deltaRibbonXml, string addInName)
    {
      List<IMiXml> children;
      children = base.GetChildrenToSave(this.Children, addInName);
      // The delta tab and its list are created only when there is something to save, so a group
      // with nothing to save leaves the delta Ribbon unchanged.
      if (children.Count > 0)
      {
        if (deltaRibbonXml.BackStageOptionTab == null)
        {
          deltaRibbonXml.BackStageOptionTab = new BackStageOptionTab();
        }
        if (deltaRibbonXml.BackStageOptionTab.Controls == null)
        {
          deltaRibbonXml.BackStageOptionTab.Controls = new List<Control>();
        }
        foreach (IMiXml xml in children)
        {
          deltaRibbonXml.BackStageOptionTab.Controls.Add(xml as Control);
        }
      }
    }
  }
}
