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
        <Value>#Prompt:Projekt# (#Name#) 1:#Scale:Karte|Prompt|Style=hide|Layer=Flur|Style=Pen (1,2,0)# #ColNummer#</Value><Style /></TextRun></TextRuns></Paragraph></Paragraphs>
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
