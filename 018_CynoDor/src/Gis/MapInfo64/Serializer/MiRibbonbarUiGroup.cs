/*
 * Presents the Ribbon's own children as a UI group and passes listing, adding and removing
 * straight to the Ribbon object. A delta save adds each child that GetChildrenToSave picks to the
 * delta Ribbon through its AddChild.
 */
using System;
using System.Collections.Generic;

namespace CynoDor.Gis.MapInfo64.Serializer
{
  public class MiRibbonbarUiGroup : MiUiGroup
  {
    public MiRibbonbarUiGroup(Ribbon xml) : base(xml)
    {
    }
    public override IEnumerable<IMiXml> Children
    {
      get { return this.Xml.Children; }
    }
    /// <summary>
    /// The same object as Xml, exposed under a Ribbon-typed name.
    /// </summary>
    public Ribbon RibbonXml
    {
      get { return this.Xml; }
    }
    public override string NodeInfo
    {
      get
      {
        if (String.IsNullOrEmpty(this.Header))
        {
          return String.Format("({0})", "Ribbon");
        }
        return this.Header;
      }
    }

    public override void AddChild(IMiXml xml)
    {
      this.Xml.AddChild(xml);
    }
    public override void RemoveChild(IMiXml xml)
    {
      this.Xml.RemoveChild(xml);
    }
    public override void RemoveChild(string name, string application)
    {
      this.Xml.RemoveChild(name, application);
    }

    public override void SaveDelta(Ribbon deltaRibbonXml, string addInName)
    {
      List<IMiXml> children = base.GetChildrenToSave(this.Children, addInName);
      foreach (IMiXml xml in children)
      {
        deltaRibbonXml.AddChild(xml);
      }
    }
  }
}
