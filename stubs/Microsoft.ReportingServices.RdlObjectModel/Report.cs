// Stand-in for Microsoft.ReportingServices.RdlObjectModel: the report, its sections, report items and data
// (views on the RDL XML, see ReportObject.cs). Only the members 037 uses.
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.ReportingServices.RdlObjectModel
{
    public class Report : ReportObject
    {
        public Report() : base("Report") { }
        internal Report(XElement element) : base(element) { }

        /// <summary>The first report section (RDL 2010 and later).</summary>
        private XElement Section => GetOrAdd(GetOrAdd(Element, "ReportSections"), "ReportSection");

        public Body Body => Wrap<Body>(GetOrAdd(Section, "Body"));
        public Page Page => Wrap<Page>(GetOrAdd(Section, "Page"));
        public RdlCollection<DataSource> DataSources => GetList<DataSource>("DataSources");
        public RdlCollection<DataSet> DataSets => GetList<DataSet>("DataSets");
        public RdlCollection<ReportParameter> ReportParameters => GetList<ReportParameter>("ReportParameters");
    }

    public class Body : ReportObject
    {
        internal Body(XElement element) : base(element) { }
        public RdlCollection<ReportItem> ReportItems => GetList<ReportItem>("ReportItems");
    }

    public class Page : ReportObject
    {
        internal Page(XElement element) : base(element) { }
        public PageSection PageHeader => GetChild<PageSection>("PageHeader");
        public PageSection PageFooter => GetChild<PageSection>("PageFooter");
    }

    public class PageSection : ReportObject
    {
        internal PageSection(XElement element) : base(element) { }
        public RdlCollection<ReportItem> ReportItems => GetList<ReportItem>("ReportItems");
    }

    /// <summary>Any report item; those 037 looks into have their own class.</summary>
    public class ReportItem : ReportObject
    {
        protected ReportItem(string elementName) : base(elementName) { }
        internal ReportItem(XElement element) : base(element) { }

        public string Name { get => GetAttribute("Name"); set => SetAttribute("Name", value); }
        public ReportSize Top { get => GetSize("Top"); set => SetSize("Top", value); }
        public ReportSize Left { get => GetSize("Left"); set => SetSize("Left", value); }
        public ReportSize Width { get => GetSize("Width"); set => SetSize("Width", value); }
        public ReportSize Height { get => GetSize("Height"); set => SetSize("Height", value); }
        public Style Style { get => GetOrAddChild<Style>("Style"); set => SetChild("Style", value); }
    }

    public class Textbox : ReportItem
    {
        /// <summary>A new text box holds one paragraph with one empty text run.</summary>
        public Textbox() : base("Textbox") { Paragraphs.Add(new Paragraph()); }
        internal Textbox(XElement element) : base(element) { }

        public bool CanGrow { get => GetBool("CanGrow"); set => SetBool("CanGrow", value); }
        public RdlCollection<Paragraph> Paragraphs => GetList<Paragraph>("Paragraphs");
    }

    public class Paragraph : ReportObject
    {
        public Paragraph() : base("Paragraph") { TextRuns.Add(new TextRun()); }
        internal Paragraph(XElement element) : base(element) { }
        public RdlCollection<TextRun> TextRuns => GetList<TextRun>("TextRuns");
    }

    public class TextRun : ReportObject
    {
        public TextRun() : base("TextRun") { Value = ""; }
        internal TextRun(XElement element) : base(element) { }
        public ReportExpression Value { get => GetText("Value"); set => SetText("Value", value.Value ?? ""); }
        public Style Style { get => GetOrAddChild<Style>("Style"); set => SetChild("Style", value); }
    }

    public class Rectangle : ReportItem
    {
        public Rectangle() : base("Rectangle") { }
        internal Rectangle(XElement element) : base(element) { }
        public RdlCollection<ReportItem> ReportItems => GetList<ReportItem>("ReportItems");
    }

    public enum SourceType { External, Embedded, Database }

    public class Image : ReportItem
    {
        public Image() : base("Image") { }
        internal Image(XElement element) : base(element) { }
        public SourceType Source { get => GetEnum("Source", SourceType.External); set => SetText("Source", value.ToString()); }
        public ReportExpression Value { get => GetText("Value"); set => SetText("Value", value.Value ?? ""); }
    }

    public enum KeepWithGroupTypes { None, Before, After }

    public class Tablix : ReportItem
    {
        public Tablix() : base("Tablix") { }
        internal Tablix(XElement element) : base(element) { }

        public string DataSetName { get => GetText("DataSetName"); set => SetText("DataSetName", value); }
        public bool RepeatColumnHeaders { get => GetBool("RepeatColumnHeaders"); set => SetBool("RepeatColumnHeaders", value); }
        public bool RepeatRowHeaders { get => GetBool("RepeatRowHeaders"); set => SetBool("RepeatRowHeaders", value); }
        public bool FixedColumnHeaders { get => GetBool("FixedColumnHeaders"); set => SetBool("FixedColumnHeaders", value); }
        public bool FixedRowHeaders { get => GetBool("FixedRowHeaders"); set => SetBool("FixedRowHeaders", value); }
        public TablixBody TablixBody => GetOrAddChild<TablixBody>("TablixBody");
        public TablixHierarchy TablixColumnHierarchy => GetOrAddChild<TablixHierarchy>("TablixColumnHierarchy");
        public TablixHierarchy TablixRowHierarchy => GetOrAddChild<TablixHierarchy>("TablixRowHierarchy");
    }

    public class TablixBody : ReportObject
    {
        internal TablixBody(XElement element) : base(element) { }
        public RdlCollection<TablixColumn> TablixColumns => GetList<TablixColumn>("TablixColumns");
        public RdlCollection<TablixRow> TablixRows => GetList<TablixRow>("TablixRows");
    }

    public class TablixColumn : ReportObject
    {
        public TablixColumn() : base("TablixColumn") { }
        internal TablixColumn(XElement element) : base(element) { }
        public ReportSize Width { get => GetSize("Width"); set => SetSize("Width", value); }
    }

    public class TablixRow : ReportObject
    {
        public TablixRow() : base("TablixRow") { }
        internal TablixRow(XElement element) : base(element) { }
        public ReportSize Height { get => GetSize("Height"); set => SetSize("Height", value); }
        public RdlCollection<TablixCell> TablixCells => GetList<TablixCell>("TablixCells");
    }

    public class TablixCell : ReportObject
    {
        public TablixCell() : base("TablixCell") { }
        internal TablixCell(XElement element) : base(element) { }
        public CellContents CellContents { get => GetChild<CellContents>("CellContents"); set => SetChild("CellContents", value); }
    }

    public class CellContents : ReportObject
    {
        public CellContents() : base("CellContents") { }
        internal CellContents(XElement element) : base(element) { }

        /// <summary>The one report item of the cell (the element beside ColSpan/RowSpan).</summary>
        public ReportItem ReportItem
        {
            get => Wrap<ReportItem>(Element.Elements().FirstOrDefault(e => e.Name.LocalName != "ColSpan" && e.Name.LocalName != "RowSpan"));
            set
            {
                Element.Elements().Where(e => e.Name.LocalName != "ColSpan" && e.Name.LocalName != "RowSpan").Remove();
                if (value != null) Element.AddFirst(Attach(value, value.Element.Name));
            }
        }
    }

    public class TablixHierarchy : ReportObject
    {
        internal TablixHierarchy(XElement element) : base(element) { }
        public RdlCollection<TablixMember> TablixMembers => GetList<TablixMember>("TablixMembers");
    }

    public class TablixMember : ReportObject
    {
        public TablixMember() : base("TablixMember") { }
        internal TablixMember(XElement element) : base(element) { }
        public Group Group { get => GetChild<Group>("Group"); set => SetChild("Group", value); }
        public bool RepeatOnNewPage { get => GetBool("RepeatOnNewPage"); set => SetBool("RepeatOnNewPage", value); }
        public KeepWithGroupTypes KeepWithGroup { get => GetEnum("KeepWithGroup", KeepWithGroupTypes.None); set => SetText("KeepWithGroup", value.ToString()); }
    }

    public class Group : ReportObject
    {
        public Group() : base("Group") { }
        internal Group(XElement element) : base(element) { }
        public string Name { get => GetAttribute("Name"); set => SetAttribute("Name", value); }
    }

    public enum BorderStyles { Default, None, Dotted, Dashed, Solid, Double, DashDot, DashDotDot }

    public class Style : ReportObject
    {
        public Style() : base("Style") { }
        internal Style(XElement element) : base(element) { }

        /// <summary>Null where the report sets no border of that kind.</summary>
        public Border Border { get => GetChild<Border>("Border"); set => SetChild("Border", value); }
        public Border TopBorder { get => GetChild<Border>("TopBorder"); set => SetChild("TopBorder", value); }
        public Border LeftBorder { get => GetChild<Border>("LeftBorder"); set => SetChild("LeftBorder", value); }
        public Border RightBorder { get => GetChild<Border>("RightBorder"); set => SetChild("RightBorder", value); }
        public Border BottomBorder { get => GetChild<Border>("BottomBorder"); set => SetChild("BottomBorder", value); }

        /// <summary>RDL's defaults where the report sets nothing: Arial 10pt, no padding.</summary>
        public ReportExpression<string> FontFamily { get => GetText("FontFamily") ?? "Arial"; set => SetText("FontFamily", value.ToString()); }
        public ReportExpression<ReportSize> FontSize { get => SizeOr("FontSize", "10pt"); set => SetText("FontSize", value.ToString()); }
        public ReportExpression<ReportSize> PaddingTop { get => SizeOr("PaddingTop", "0pt"); set => SetText("PaddingTop", value.ToString()); }
        public ReportExpression<ReportSize> PaddingBottom { get => SizeOr("PaddingBottom", "0pt"); set => SetText("PaddingBottom", value.ToString()); }
        public ReportExpression<ReportColor> BackgroundColor
        {
            get => new ReportExpression<ReportColor> { Expression = GetText("BackgroundColor") };
            set => SetText("BackgroundColor", value.ToString());
        }

        internal ReportExpression<ReportSize> SizeOr(string name, string empty) => ReportSize.Parse(GetText(name) ?? empty);
    }

    public class Border : ReportObject
    {
        public Border() : base("Border") { }
        internal Border(XElement element) : base(element) { }
        /// <summary>RDL's default width is 1pt.</summary>
        public ReportExpression<ReportSize> Width { get => ReportSize.Parse(GetText("Width") ?? "1pt"); set => SetText("Width", value.ToString()); }
        public ReportExpression<BorderStyles> Style { get => GetEnum("Style", BorderStyles.Default); set => SetText("Style", value.ToString()); }
    }
}
