using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using CynoDor.MapAndReport;
using CynoDor.MapAndReport.Tools;
using CynoDor.MapAndReport.Tools.MapInfoExport;
using CynoDor.MapAndReport.Tools.SSRSExport;
using CynoDor.MapAndReport.Tools.SSRSExport.Keyword;
using Ookii.CommandLine;
using Xunit;
using StandInMapInfo = global::MapInfo.Application;

namespace CynoDor.Tests
{
    // Mono has no WPF: the shell, its window and Globals' constructor (WPF metadata) do not load there. The logic under
    // the shell runs directly; Globals is made without its constructor, MapInfo is the COM stand-in (CynoDor.Interop.MI17).
    public class Part037_MapAndReportTests : IDisposable
    {
        // An RDL 2008 template (the upgrader brings it to 2016): prompts, a map scale with layers, a MapBasic query
        // that becomes a table, an external map image without value and a report parameter.
        private const string Template = @"<?xml version=""1.0"" encoding=""utf-8""?>
<Report xmlns=""http://schemas.microsoft.com/sqlserver/reporting/2008/01/reportdefinition"">
  <Body>
    <ReportItems>
      <Textbox Name=""Titel""><Paragraphs><Paragraph><TextRuns><TextRun>
        <Value>#Prompt:Projekt# (#Name#) #Scale:Karte|Prompt|Style=hide|Layer=Flur|Style=Pen (1,2,0)# #ColNummer#</Value><Style /></TextRun></TextRuns></Paragraph></Paragraphs>
        <Top>0cm</Top><Left>0cm</Left><Width>10cm</Width><Height>1cm</Height><Style /></Textbox>
      <Textbox Name=""Art""><Paragraphs><Paragraph><TextRuns><TextRun><Value>#Prompt:Art=Bestand;Planung#</Value><Style /></TextRun></TextRuns></Paragraph></Paragraphs><Style /></Textbox>
      <Textbox Name=""Liste""><CanGrow>true</CanGrow><Paragraphs><Paragraph><TextRuns><TextRun>
        <Value>Select Nummer, Flaeche From Flur Where Obj Within (Select Obj From Selection)</Value><Style><FontSize>12pt</FontSize></Style></TextRun></TextRuns></Paragraph></Paragraphs>
        <Top>2cm</Top><Left>0cm</Left><Width>10cm</Width><Height>3cm</Height><Style><Border><Style>Solid</Style></Border><PaddingTop>2pt</PaddingTop></Style></Textbox>
      <Image Name=""Karte""><Source>External</Source><Value /><Top>6cm</Top><Left>0cm</Left><Width>10cm</Width><Height>8cm</Height></Image>
    </ReportItems>
    <Height>15cm</Height>
  </Body>
  <Width>16cm</Width>
  <Page />
  <ReportParameters><ReportParameter Name=""Datum""><DataType>String</DataType></ReportParameter></ReportParameters>
</Report>";

        private readonly string _dir = Path.Combine(Path.GetTempPath(), "t037_" + Guid.NewGuid().ToString("N"));
        private readonly string _template;

        public Part037_MapAndReportTests()
        {
            Directory.CreateDirectory(_dir);
            _template = Path.Combine(_dir, "Plan.rdlc");
            File.WriteAllText(_template, Template);
        }

        public void Dispose() => Directory.Delete(_dir, true);

        // MapInfo's answers: map window 7 (its clone 12 shows the layers Flur and Wege), one selected object "4711",
        // the query table DataSet_Liste with the columns Nummer and Flaeche and no rows.
        private const string EvalAnswers = @"
FrontWindow() => 7
WindowInfo(7, 3) => 1
WindowInfo(7, 4) => 20
WindowInfo(7, 5) => 15
WindowInfo(7, 9) => 0
WindowInfo(7, 45) => F
SessionInfo(2) => m
SessionInfo(4) => cm
SelectionInfo(2) => Query1
SelectionInfo(3) => 1
NumTables() => 1
TableInfo(1, 1) => Flur
TableInfo(Query1, 3) => 2
NumWindows() => 3
WindowId(3) => 12
MapperInfo(7, 2) => 1000
MapperInfo(7, 12) => m
MapperInfo(7, 22) => CoordSys Earth Projection 8, 104, ""m"", 9, 0, 0.9996, 500000, 0
MapperInfo(12,9) => 2
LayerInfo(12,1,1) & "";"" & LayerInfo(12,2,1) => Flur;Wege
LayerInfo(12, 1, 1) => Flur
LayerInfo(12, 2, 1) => Wege
LayerInfo(12, 1, 24) => 0
LayerInfo(12, 2, 24) => 0
((TableInfo(ExportImageSelection, 20) + TableInfo(ExportImageSelection, 22)) / 2) => 500100
((TableInfo(ExportImageSelection, 21) + TableInfo(ExportImageSelection, 23)) / 2) => 5700200
ExportImageSelection.Nummer => 4711
TableInfo(DataSet_Liste, 4) => 2
TableInfo(DataSet_Liste, 6) => F
TableInfo(tmpRowCount ,8) => 0
";

        /// <summary>Globals without its WPF constructor; a running stand-in MapInfo answering EvalAnswers.</summary>
        private static void StartMapInfo()
        {
            typeof(Globals).GetField("_globals", BindingFlags.NonPublic | BindingFlags.Static)
                .SetValue(null, FormatterServices.GetUninitializedObject(typeof(Globals)));
            typeof(CynoDor.Gis.MapInfo.Common).GetField("_Mi", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
            StandInMapInfo.Start();
            foreach (var line in EvalAnswers.Split('\n').Where(l => l.Contains("=>")))
                StandInMapInfo.EvalValues[line.Substring(0, line.IndexOf("=>")).Trim()] = line.Substring(line.IndexOf("=>") + 2).Trim();
            foreach (var window in new[] { 7, 12 })
                foreach (var (info, value) in new[] { (3, "500000"), (4, "5700000"), (5, "499000"), (6, "5699000"), (7, "501000"), (8, "5701000") })
                    StandInMapInfo.EvalValues[$"MapperInfo({window}, {info})"] = value;
            var table = new global::MapInfo.StandInTable();
            table.FieldList.Add(new global::MapInfo.StandInField { Name = "Nummer", Type = 1, Width = 10 });
            table.FieldList.Add(new global::MapInfo.StandInField { Name = "Flaeche", Type = 8 });
            StandInMapInfo.Tables["DataSet_Liste"] = table;
        }

        [Fact]
        public void ReportBuilder_ExportsAPdfPerSelectedObject_WithMapImageKeywordsAndQueryTable()
        {
            StartMapInfo();
            var prompts = new ReportDefinition(_template).GetPrompts().ToList();
            prompts[0].Value = "A";
            prompts[1].Value = "2500";
            prompts[3].Value = "1.1.2027";
            var builder = new ReportBuilder { Dpi = 150, CenterReport = true, MultiReport = true, FilePattern = "#Name#-#ColNummer#", KeepImageFiles = true, KeepTemplateFiles = true };

            builder.Export(_template, _dir, prompts);

            var sent = StandInMapInfo.Log.Where(l => l.StartsWith("Do: ") && !l.Contains("PROGRESSBARS")).ToList();
            Assert.Contains("Do: Remove Map Window 12 Layer \"Wege\"", sent);
            Assert.Contains("Do: Set Map Window 12 Layer Flur Pen (1,2,0)", sent);
            var image = Path.Combine(_dir, "Plan", "1", "Karte.PNG");
            Assert.Contains($"Do: Insert Into ExportImageProperties Values (12, 100, 80, \"mm\", 2500, \"PNG\", 150, 500100, 5700200, \"{image}\", 0) Commit Table ExportImageProperties", sent);
            Assert.Contains($"Do: Run Application \"{Globals.GetInfo.AppPath}\\exportImageCentered.MBX\"", sent);
            Assert.Contains("Do: Select Nummer, Flaeche From Flur Where Obj Within (Select Obj From ExportImageSelectionTemp) INTO DataSet_Liste NOSELECT", sent);

            var parsed = File.ReadAllText(Path.Combine(_dir, "Plan", "1", "Definition (All keywords parsed).rdl"));
            Assert.Contains("<Value>A (Plan) 1:2500 4711</Value>", parsed);
            Assert.Contains($"<Value>{new Uri(image).AbsoluteUri}</Value>", parsed);
            Assert.Contains("<Tablix Name=\"Liste\">", parsed);
            Assert.Contains("<Value>=Fields!Flaeche.Value</Value>", parsed);
            Assert.Contains("<DataSet Name=\"DataSet_Liste\">", parsed);

            var pdf = File.ReadAllText(Path.Combine(_dir, "Plan-4711.pdf"));
            Assert.StartsWith("%PDF-1.4", pdf);
            Assert.Contains("DataSet DataSet_Liste: 0 rows", pdf);
            Assert.Contains("Parameter Datum: 1.1.2027", pdf);
        }

        [Fact]
        public void ReportBuilder_EmptyPattern_FixedBoxWithoutBorder_TablixWithMergedCells()
        {
            // The query box keeps its size and has no border; a tablix cell spans two columns, so the second has no contents.
            const string merged = @"<Tablix Name=""Kopf""><TablixBody><TablixColumns><TablixColumn><Width>5cm</Width></TablixColumn><TablixColumn><Width>5cm</Width></TablixColumn></TablixColumns>
              <TablixRows><TablixRow><Height>1cm</Height><TablixCells><TablixCell><CellContents><Textbox Name=""Zelle""><Paragraphs><Paragraph><TextRuns><TextRun><Value>#Name#</Value><Style /></TextRun></TextRuns></Paragraph></Paragraphs><Style /></Textbox><ColSpan>2</ColSpan></CellContents></TablixCell><TablixCell /></TablixCells></TablixRow></TablixRows></TablixBody></Tablix>";
            File.WriteAllText(_template, Template.Replace("<CanGrow>true</CanGrow>", "").Replace("<Border><Style>Solid</Style></Border>", "").Replace("<Image Name=\"Karte\">", merged + "<Image Name=\"Karte\">"));
            StartMapInfo();
            var prompts = new ReportDefinition(_template).GetPrompts().ToList();
            prompts[1].Value = "2500";
            var builder = new ReportBuilder { Dpi = 150, CenterReport = true, MultiReport = true, FilePattern = "", KeepTemplateFiles = true };

            builder.Export(_template, _dir, prompts);

            // An empty pattern names the report after the template and its number, inside the output folder.
            Assert.True(File.Exists(Path.Combine(_dir, "Plan1.pdf")));
            var parsed = File.ReadAllText(Path.Combine(_dir, "Plan", "1", "Definition (All keywords parsed).rdl"));
            Assert.Contains("<Rectangle Name=\"Rectangle_Liste\">", parsed);
            Assert.Contains("<Value>Plan</Value>", parsed);
        }

        [Fact]
        public void Arguments_TemplateAndOutputRequired_PromptValuesAsKeyValue()
        {
            var parser = new CommandLineParser(typeof(MapAndReportArguments));
            var args = (MapAndReportArguments)parser.Parse(new[] { "-t", "Plan.rdlc", "-o", "Export", "-v", "Projekt=A=1", "-v", "Art=Bestand", "-i", "150", "-q" });

            Assert.Equal("Plan.rdlc", args.TemplatePath);
            Assert.Equal("Export", args.OutputFolder);
            Assert.Equal(new Dictionary<string, string> { { "Projekt", "A=1" }, { "Art", "Bestand" } }, args.Values);
            Assert.Equal(150, args.Dpi);
            Assert.True(args.Quiet);
            Assert.Null(args.CenterReport);
            // The record card (027 KarteiButtons) passes its flags as -c:True -q:False.
            var card = (MapAndReportArguments)parser.Parse(new[] { "-t", "Plan.rdlc", "-o", "Export", "-i", "300", "-c:True", "-q:False" });
            Assert.True(card.CenterReport);
            Assert.False(card.Quiet);
            Assert.Throws<CommandLineArgumentException>(() => parser.Parse(new[] { "-t", "Plan.rdlc" }));
            Assert.Throws<CommandLineArgumentException>(() => parser.Parse(new[] { "Plan.rdlc", "Export", "-v", "Projekt" }));
        }

        [Fact]
        public void ReportDefinition_FindsPromptsScalesAndExternalImages()
        {
            var definition = new ReportDefinition(_template);
            var prompts = definition.GetPrompts().ToList();

            Assert.Equal(new[] { "Projekt:PromptTextBox", "Karte:PromptScale", "Art:PromptComboBox", "Datum:PromptTextBox" },
                prompts.Select(p => p.Name + ":" + p.GetType().Name));
            Assert.Equal(new[] { "Bestand", "Planung" }, ((PromptComboBox)prompts[2]).Values);
            Assert.Equal("Bestand", prompts[2].Value);

            prompts[1].Value = "1:2500";
            var map = definition.GetMapProperties(prompts).Single();
            Assert.Equal("Karte", map.ImageName);
            Assert.Equal(ScaleType.Value, map.ScaleType);
            Assert.Equal("1:2500", map.ScaleString());
            Assert.Equal("hide", map.Style);
            Assert.Equal("Flur", map.LayerList.Single().Value);
            Assert.Equal("Pen (1,2,0)", map.LayerList.Single().Style);
            Assert.Equal("Karte", definition.ExternalImagesWithoutValue.Single().Name);

            Assert.Matches(Keywords.SelectWhereStatementRegex, "Select * From Flur Where Obj Within (Select Obj From Selection)");
            Assert.DoesNotMatch(Keywords.SelectWhereStatementRegex, "Flur");
            Assert.Equal("Select Obj From ExportImageSelectionTemp Where ID In (Select ID From ExportImageSelectionTemp)",
                Keywords.FixSelectionQuery("Select Obj From Selection Where ID In (Select ID From selection)", "ExportImageSelectionTemp"));
        }
    }
}
