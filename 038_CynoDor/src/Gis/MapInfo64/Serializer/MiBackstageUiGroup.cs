/*
 * Wraps the backstage as a UI group whose only child is a MiBackstageOptionUiGroup built over the
 * same Ribbon. The child list is fixed at construction, so AddChild and both RemoveChild overloads
 * leave it unchanged, and SaveDelta hands the work to the option group.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    public class MiBackstageUiGroup : MiUiGroup
    {
        private MiBackstageOptionUiGroup _Options;
        private List<IMiXml> _Children;

        public MiBackstageUiGroup(Ribbon xml)
            : base(xml)
        {
            _Children = new List<IMiXml>();
            // Reading Options here creates the option group once, so the child list and the
            // property refer to the same instance.
            _Children.Add(this.Options);
        }

        public MiBackstageOptionUiGroup Options
        {
            get
            {
                if (_Options == null)
                    _Options = new MiBackstageOptionUiGroup(Xml);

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
            // Nicht sinnvoll
        }

        public override void RemoveChild(IMiXml xml)
        {
            // Nicht sinnvoll, 
        }

        public override void RemoveChild(string name, string application)
        {
            // Nicht sinnvoll
        }

        public override string NodeInfo
        {
            get
            {
                // Without a header the node gets the same label as the option group.
                if (string.IsNullOrEmpty(this.Header))
                    return string.Format("({0})", "Backstage Option");
                else
                    return this.Header;
            }

        }

        public override void SaveDelta(Ribbon deltaRibbonXml, string addInName)
        {
            // Backstage Options neu hinzufügen
            foreach (var child in this.Children)
            {
                // Children holds only the option group, so this test matches exactly that one
                // item.
                var optionGroup = child as MiBackstageOptionUiGroup;
                if (optionGroup != null)
                    optionGroup.SaveDelta(deltaRibbonXml, addInName);
            }
        }
    }
}
