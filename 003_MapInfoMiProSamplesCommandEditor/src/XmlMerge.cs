using System.Linq;
using System.Xml;

namespace MapInfo.MiPro.Samples.CommandEditor
{
    /// <summary>
    /// Merges changed settings into an existing XML tree (the MAPINFOPRO.MNU file) without adding to it.
    /// </summary>
    internal static class XmlMerge
    {
        /// <summary>
        /// Each source element updates the target child it matches: the child of the same name, and among several of
        /// that name the one whose first child element holds the same text (a command's Name). Its attributes are set,
        /// a text-only element takes the source text, other elements are merged child by child. Source elements the
        /// target does not hold are left out.
        /// </summary>
        public static void UpdateExistingElementsAndAttribsRecurse(XmlNodeList sourceNodes, XmlNode targetNode)
        {
            foreach (var source in sourceNodes.OfType<XmlElement>())
            {
                var target = FindMatch(source, targetNode);
                if (target == null)
                {
                    continue;
                }

                foreach (XmlAttribute attribute in source.Attributes)
                {
                    if (attribute.Prefix != "xmlns" && attribute.Name != "xmlns")
                    {
                        target.SetAttribute(attribute.Name, attribute.Value);
                    }
                }

                if (source.ChildNodes.OfType<XmlElement>().Any())
                {
                    UpdateExistingElementsAndAttribsRecurse(source.ChildNodes, target);
                }
                else
                {
                    target.InnerText = source.InnerText;
                }
            }
        }

        private static XmlElement FindMatch(XmlElement source, XmlNode targetNode)
        {
            var candidates = targetNode.ChildNodes.OfType<XmlElement>().Where(e => e.Name == source.Name).ToList();
            var key = source.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            if (key == null || candidates.Count < 2)
            {
                return candidates.FirstOrDefault();
            }

            return candidates.FirstOrDefault(c => c.ChildNodes.OfType<XmlElement>().FirstOrDefault(e => e.Name == key.Name)?.InnerText == key.InnerText);
        }
    }
}
