// Stand-in for Microsoft.ReportingServices.RdlObjectModel: data sources, data sets, fields and report parameters of
// an RDL report (views on the XML, see ReportObject.cs). Only the members 037 uses.
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.ReportingServices.RdlObjectModel
{
    public enum SecurityTypeEnum { None, Integrated, DataBase }

    public class DataSource : ReportObject
    {
        public DataSource() : base("DataSource") { }
        internal DataSource(XElement element) : base(element) { }
        public string Name { get => GetAttribute("Name"); set => SetAttribute("Name", value); }
        /// <summary>Null for a shared data source (DataSourceReference).</summary>
        public ConnectionProperties ConnectionProperties { get => GetChild<ConnectionProperties>("ConnectionProperties"); set => SetChild("ConnectionProperties", value); }
        public SecurityTypeEnum SecurityType
        {
            get => System.Enum.TryParse((string)Element.Element(RdNs + "SecurityType"), out SecurityTypeEnum v) ? v : SecurityTypeEnum.None;
            set => Element.SetElementValue(RdNs + "SecurityType", value.ToString());
        }
    }

    public class ConnectionProperties : ReportObject
    {
        public ConnectionProperties() : base("ConnectionProperties") { }
        internal ConnectionProperties(XElement element) : base(element) { }
        public string DataProvider { get => GetText("DataProvider"); set => SetText("DataProvider", value); }
        public ReportExpression ConnectString { get => GetText("ConnectString"); set => SetText("ConnectString", value.Value ?? ""); }
    }

    public class DataSet : ReportObject
    {
        public DataSet() : base("DataSet") { }
        internal DataSet(XElement element) : base(element) { }
        public string Name { get => GetAttribute("Name"); set => SetAttribute("Name", value); }
        public Query Query { get => GetChild<Query>("Query"); set => SetChild("Query", value); }
        public RdlCollection<Field> Fields => GetList<Field>("Fields");
    }

    public class Query : ReportObject
    {
        public Query() : base("Query") { }
        internal Query(XElement element) : base(element) { }
        public string DataSourceName { get => GetText("DataSourceName"); set => SetText("DataSourceName", value); }
        public ReportExpression CommandText { get => GetText("CommandText"); set => SetText("CommandText", value.Value ?? ""); }

        /// <summary>The report's data source named by DataSourceName (null outside a report).</summary>
        public DataSource DataSource =>
            Element.Document == null ? null
                : new Report(Element.Document.Root).DataSources.FirstOrDefault(d => d.Name == DataSourceName);
    }

    public class Field : ReportObject
    {
        public Field() : base("Field") { }
        internal Field(XElement element) : base(element) { }
        public string Name { get => GetAttribute("Name"); set => SetAttribute("Name", value); }
        public string DataField { get => GetText("DataField"); set => SetText("DataField", value); }
        public string TypeName
        {
            get => (string)Element.Element(RdNs + "TypeName");
            set => Element.SetElementValue(RdNs + "TypeName", value);
        }
    }

    public class ReportParameter : ReportObject
    {
        public ReportParameter() : base("ReportParameter") { }
        internal ReportParameter(XElement element) : base(element) { }
        public string Name { get => GetAttribute("Name"); set => SetAttribute("Name", value); }
    }
}
