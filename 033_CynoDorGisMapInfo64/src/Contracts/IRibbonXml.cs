/*
 * Extends IMiXml and redeclares Index, Comment, KeyTip and Type with the same types, hiding the
 * inherited members.
 */
using System.Xml.Serialization;
using static CynoDor.Gis.MapInfo64.Serializer.Control;
using CynoDor.Gis.MapInfo64.Serializer;

namespace CynoDor.Gis.MapInfo64.Contracts
{
    public interface IRibbonXml : IMiXml
    {
        int Index
        {
            get;
            set;
        }

        string Comment { get; set; }

        string KeyTip { get; set; }

        TypeEnum Type { get; set; }
    }

}
