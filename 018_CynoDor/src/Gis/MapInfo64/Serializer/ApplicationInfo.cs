/*
 * Application metadata for XML serialization; only Description and ImageUri are written, because
 * Name and Version carry XmlIgnore.
 */
using System;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.Serializer
{
  [XmlRoot]
  public class ApplicationInfo
  {
    [XmlIgnore]
    public string Name { get; set; }
    [XmlElement]
    public string Description { get; set; }
    [XmlIgnore]
    public string Version { get; set; }
    [XmlElement]
    public string ImageUri { get; set; }
  }
}
