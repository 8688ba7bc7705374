using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using CynoDor.MapAndReport.Tools.MapInfoExport;
using Microsoft.ReportingServices.RdlObjectModel;

namespace CynoDor.MapAndReport.Tools.SSRSExport.Keyword
{
    /// <summary>
    /// The keywords a template's text runs may hold:
    /// #Name#: template name; #Date#: today's date;
    /// #Col1#, #ColSpaltenName#: value of a column of the current object (a number counts the columns);
    /// #Prompt:Name#: a value the user enters; #Prompt:Name=a;b;c#: one the user chooses;
    /// #Scale:Image|Scale|Option=...# properties of the map image named Image, shown as its scale (1:1000). Scale is a
    /// number, Map (the map window's), Selection (fitting the selection, Padding=mm around it) or Prompt (the user
    /// enters it). Style= before any Layer= styles the selection layer (hide, none or a MapBasic clause); Layer= (a
    /// layer name or a Select ... Where ... query) limits the map to these layers, a Style= after it styles that layer.
    /// A text box whose text is a MapBasic Select becomes a table of the query's result. In queries "Selection" stands
    /// for the selected objects.
    /// </summary>
    internal static class Keywords
    {
        public static readonly Regex PatternColumnRegEx = new Regex(@"#Col(?<Column>[^#]+)#", RegexOptions.IgnoreCase);

        public static readonly Regex PromptRegEx = new Regex(@"#Prompt:(?<Name>[^#=]+)(=(?<Values>[^#]*))?#", RegexOptions.IgnoreCase);

        public static readonly Regex ScaleRegEx = new Regex(@"#Scale:(?<Image>[^#|]+)\|(?<Scale>[^#|]+)(?<Options>[^#]*)#", RegexOptions.IgnoreCase);

        public static readonly Regex QueryRegEx = new Regex(@"^\s*Select\s.+\sFrom\s.+$", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        public static readonly Regex SelectWhereStatementRegex = new Regex(@"^\s*Select\s.+\sFrom\s.+\sWhere\s.+$", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        private static readonly Regex SelectionRegEx = new Regex(@"\bSelection\b", RegexOptions.IgnoreCase);

        public static bool HasQuery(this string text)
        {
            return QueryRegEx.IsMatch(text);
        }

        public static IEnumerable<Prompt> GetPrompts(string text)
        {
            foreach (Match match in PromptRegEx.Matches(text))
            {
                var name = match.Groups["Name"].Value.Trim();
                if (match.Groups["Values"].Success)
                    yield return new PromptComboBox(name, match.Groups["Values"].Value.Split(';').Select(v => v.Trim()).ToList());
                else
                    yield return new PromptTextBox(name);
            }

            foreach (Match match in ScaleRegEx.Matches(text))
            {
                if (match.Groups["Scale"].Value.Trim().Equals("Prompt", StringComparison.OrdinalIgnoreCase))
                    yield return new PromptScale(match.Groups["Image"].Value.Trim());
            }
        }

        public static IEnumerable<MapProperties> GetScales(string text, List<Prompt> prompts)
        {
            foreach (Match match in ScaleRegEx.Matches(text))
            {
                var imageName = match.Groups["Image"].Value.Trim();
                var scale = match.Groups["Scale"].Value.Trim();
                var layers = new List<Layer>();
                string style = null;
                float padding = 10;

                foreach (var option in match.Groups["Options"].Value.Split('|').Where(o => o.Contains("=")))
                {
                    var value = option.Substring(option.IndexOf('=') + 1).Trim();
                    switch (option.Substring(0, option.IndexOf('=')).Trim().ToLowerInvariant())
                    {
                        case "layer":
                            layers.Add(new Layer(value));
                            break;
                        case "style":
                            if (layers.Any())
                                layers.Last().Style = value;
                            else
                                style = value;
                            break;
                        case "padding":
                            padding = float.Parse(value, CultureInfo.InvariantCulture);
                            break;
                    }
                }

                MapProperties properties;
                if (scale.Equals("Map", StringComparison.OrdinalIgnoreCase))
                    properties = new MapProperties(imageName, ScaleType.Map, layers);
                else if (scale.Equals("Selection", StringComparison.OrdinalIgnoreCase))
                    properties = new MapProperties(imageName, ScaleType.Selection, layers, padding);
                else
                {
                    // Prompt: the value the user gave the image's scale prompt, "1000" or "1:1000".
                    if (scale.Equals("Prompt", StringComparison.OrdinalIgnoreCase))
                        scale = prompts.FirstOrDefault(p => p is PromptScale && p.Name == imageName)?.Value ?? "";
                    properties = new MapProperties(imageName, float.Parse(scale.Split(':').Last(), CultureInfo.InvariantCulture), layers);
                }

                properties.Style = style;
                yield return properties;
            }
        }

        /// <summary>
        /// The text box's query becomes a data set and a table in the text box's place, named after the text box.
        /// </summary>
        public static DynamicTablix CreateTablixFromTextbox(ReportDefinition reportDefinition, MapInfoExporter mapInfoExporter, Textbox textbox)
        {
            var query = textbox.Paragraphs.First().TextRuns.First().Value.ToString();
            var dataSetName = "DataSet_" + textbox.Name;
            var dataTable = mapInfoExporter.GetDataTable(query, -1, false, dataSetName);
            dataTable.TableName = dataSetName;

            reportDefinition.CreateDataSet(query, dataTable);
            var tablix = new DynamicTablix(textbox.Name, textbox, dataTable);
            reportDefinition.ReplaceItem(textbox, tablix.ItemOnReport);
            return tablix;
        }

        public static string ParseColumns(ReportDefinition reportDefinition, MapInfoExporter mapInfoExporter, string value)
        {
            return PatternColumnRegEx.Replace(value, match => mapInfoExporter.CurrentValue(match.Groups["Column"].Value));
        }

        public static string ReplacementString(ReportDefinition reportDefinition, MapInfoExporter mapInfoExporter, string value, List<Prompt> prompts, string reportPath)
        {
            value = PromptRegEx.Replace(value, match => prompts.FirstOrDefault(p => p.Name == match.Groups["Name"].Value.Trim())?.Value ?? "");
            value = ScaleRegEx.Replace(value, match => mapInfoExporter.MapImages
                .FirstOrDefault(i => i.Image.Name == match.Groups["Image"].Value.Trim())?.MapProperties.ScaleString() ?? "");
            return value.Replace("#Name#", Path.GetFileNameWithoutExtension(reportPath))
                        .Replace("#Date#", DateTime.Now.ToShortDateString());
        }

        /// <summary>
        /// "Selection" in a query is pointed at the table the selection was saved to.
        /// </summary>
        public static string FixSelectionQuery(string query, string tableName)
        {
            return SelectionRegEx.Replace(query, tableName);
        }
    }
}
