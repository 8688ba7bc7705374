/*
 * Treats the Ribbon itself as the UI group for the ribbon bar: Children, AddChild and both
 * RemoveChild overloads pass straight through to the Ribbon's own members. SaveDelta adds each
 * child that GetChildrenToSave picks for one add-in to the delta Ribbon through its AddChild.
 */
using System.Collections.Generic;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    public class MiRibbonbarUiGroup : MiUiGroup
    {
        public MiRibbonbarUiGroup(Ribbon xml)
            : base(xml)
        {
        }

        public override IEnumerable<IMiXml> Children
        {
            get { return Xml.Children; }
        }

        /// <summary>
        /// Gives callers typed access to the wrapped Ribbon.
        /// </summary>
        public Ribbon RibbonXml { get { return Xml; } }

        public override string NodeInfo
        {
            get
            {
                if (string.IsNullOrEmpty(this.Header))
                    return string.Format("({0})", "Ribbon");
                else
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
            foreach (IMiXml child in this.GetChildrenToSave(this.Children, addInName))
            {
                // Unlike the other groups, no container is created here; placing the child is left
                // to the delta Ribbon's AddChild.
                deltaRibbonXml.AddChild(child);
            }
        }
    }
}
