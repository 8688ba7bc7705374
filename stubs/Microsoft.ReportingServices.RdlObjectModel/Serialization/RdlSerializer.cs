// Stand-in for Microsoft.ReportingServices.RdlObjectModel.Serialization.RdlSerializer and
// Microsoft.ReportingServices.ReportProcessing.RDLUpgrader: read an RDL/RDLC file into the object model, write it back,
// and bring an older RDL (2005, 2008, 2010) to the 2016 namespace with its body, width and page in a report section.
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.ReportingServices.RdlObjectModel.Serialization
{
    public class RdlSerializer
    {
        public Report Deserialize(Stream stream) => new Report(XDocument.Load(stream).Root);

        public void Serialize(TextWriter writer, Report report)
        {
            var document = report.Element.Document ?? new XDocument(report.Element);
            document.Save(writer);
        }
    }
}

namespace Microsoft.ReportingServices.ReportProcessing
{
    using Microsoft.ReportingServices.RdlObjectModel;

    public static class RDLUpgrader
    {
        public static Stream UpgradeToCurrent(Stream stream)
        {
            var document = XDocument.Load(stream);
            var root = document.Root;
            var old = root.Name.Namespace;
            if (old != ReportObject.Ns)
            {
                foreach (var element in root.DescendantsAndSelf().Where(e => e.Name.Namespace == old))
                    element.Name = ReportObject.Ns + element.Name.LocalName;
                root.Attributes().Where(a => a.IsNamespaceDeclaration && a.Name.LocalName == "xmlns").Remove();
            }
            if (root.Element(ReportObject.Ns + "ReportSections") == null)
            {
                var parts = root.Elements().Where(e => e.Name == ReportObject.Ns + "Body" || e.Name == ReportObject.Ns + "Width" || e.Name == ReportObject.Ns + "Page").ToList();
                parts.Remove();
                root.Add(new XElement(ReportObject.Ns + "ReportSections", new XElement(ReportObject.Ns + "ReportSection", parts)));
            }
            var result = new MemoryStream();
            document.Save(result);
            result.Position = 0;
            return result;
        }
    }
}
