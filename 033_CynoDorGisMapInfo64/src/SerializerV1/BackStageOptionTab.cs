/*
 * Serializable holder for a Controls list, written as the BackStageOptionTab element inside
 * Ribbon.
 */
using CynoDor.Gis.MapInfo64.Serializer;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.SerializerV1
{
    [XmlRoot]
    public class BackStageOptionTab
    {
        public List<Control> Controls { get; set; }
    }
}
