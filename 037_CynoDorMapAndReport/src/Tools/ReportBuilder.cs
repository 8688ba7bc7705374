/*
 * Runs a batch report export. It builds a map exporter and a report exporter that share one output
 * path and the template's base file name, then loops once per report: the map side exports images
 * and the report side renders a file from them. File names come from a placeholder pattern that is
 * resolved for each report and made unique on disk. CleanUp does nothing until Export has created
 * the map exporter.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using CynoDor.MapAndReport.Tools.MapInfoExport;
using CynoDor.MapAndReport.Tools.SSRSExport;
using CynoDor.MapAndReport.Tools.SSRSExport.Keyword;
using CynoDor.Shared.Error;

namespace CynoDor.MapAndReport.Tools {
    internal class ReportBuilder {
        private MapInfoExporter MapInfoExporter { get; set; }
        public int Dpi { private get; set; }
        public bool CenterReport { get; set; }
        public bool MultiReport { get; set; }
        public string FilePattern { get; set; }
        public bool KeepImageFiles { get; set; }
        public bool KeepTemplateFiles { get; set; }
        public bool OpenResultAfterFinished { get; set; }

        public void Export(string reportTemplate, string outputPath, List<Prompt> prompts) {
            // Report
            string baseFilename = Path.GetFileNameWithoutExtension(reportTemplate);

            MapInfoExporter = new MapInfoExporter(outputPath)
            {
                Dpi = Dpi,
                CenterReport = CenterReport,
                MultiReport = MultiReport,
                KeepImageFiles = KeepImageFiles,
                OutputName = baseFilename
            };

            var reportExporter = new ReportExporter(reportTemplate, null)
            {
                KeepTemplateFiles = KeepTemplateFiles,
                OutputPath = outputPath,
                OutputName = baseFilename
            };

            // In multi mode this count sets how many reports are made. With centering or multi
            // mode on, an empty selection is rejected.
            int exportCount = MapInfoExporter.GetSelectionCount();

            if (exportCount == 0 && (CenterReport || MultiReport))
            {
                throw new ErrorHandler.NoMapInfoSelectionException();
            }

            // Without multi mode exactly one report is exported whatever the selection size.
            // Together with the check above, this means the loop always runs at least once.
            if (!MultiReport)
            {
                exportCount = 1;
            }

            // Map images are exported for each report only when the template declares external
            // images that have no value.
            var useImageMap = reportExporter.ReportDefinition.ExternalImagesWithoutValue.Count > 0;
            Console.WriteLine(@"Exporting {0} reports", exportCount);

            // Image preparation runs once, before the loop, using the template's definition and
            // the user's prompt values.
            MapInfoExporter.PrepareMapImages(reportExporter.ReportDefinition, prompts);

            string reportPath = "";

            int curIdx;
            for (curIdx = 1; curIdx <= exportCount; curIdx++)
            {
                // On the 50th, 100th and later multiples, the GIS is reinitialized before that
                // report is exported.
                if (curIdx % 50 == 0)
                {
                    MapInfoExporter.Mi.InitGis(true);
                    Console.WriteLine("Gis resettet");
                }
                
                Console.WriteLine(string.Format("Exporting report #{0}", curIdx));

                if (useImageMap)
                {
                    MapInfoExporter.ExportNext();
                    // The report exporter takes the image paths the map exporter has just
                    // produced, so ExportNext has to run first.
                    reportExporter.ImagePaths = MapInfoExporter.CurrentImagePaths;
                }

                reportPath = GetFileName(outputPath, baseFilename, FilePattern, curIdx.ToString());
                reportExporter.SelectNext();
                reportExporter.ExportReport(MapInfoExporter, reportPath, prompts);
            }

            if (!OpenResultAfterFinished)
            {
                return;
            }

            // After the loop curIdx equals exportCount + 1, so 2 means exactly one report was
            // made. In that case the report file itself is opened; otherwise the output folder is.
            Process.Start(curIdx == 2 ? reportPath : outputPath);
        }

        /// <summary>
        /// Example: with pattern "#Name#_#Number#", base "Plan" and number "3", the result is
        /// "Plan_3". This is joined to outputPath and becomes "…\Plan_3.pdf", or "…\Plan_3-1.pdf",
        /// "-2" and so on if that file already exists.
        /// </summary>
        private string GetFileName(string outputPath, string baseFileName, string pattern, string currNum) {
            string result = pattern;
            Dictionary<string, string> replacements = new Dictionary<string, string> {
                { "#Name#", baseFileName },
                { "#Number#", currNum },
                { "#Timestamp#", DateTime.Now.ToString("yyyy.MM.dd-HH.mm.ss.ff") }
            };

            foreach (System.Text.RegularExpressions.Match match in Keywords.PatternColumnRegEx.Matches(pattern))
            {
                // A fixed key is never overridden, and a column placeholder that appears twice is
                // looked up only once. Its value comes from the map exporter's current value for
                // that column.
                if (!replacements.ContainsKey(match.ToString()))
                {
                    replacements.Add(match.ToString(), MapInfoExporter.CurrentValue(match.Groups["Column"].Value));
                }
            }

            foreach (var rp in replacements)
            {
                result = result.Replace(rp.Key, rp.Value);
            }

            // When every placeholder resolves to empty text, or the pattern is empty, the name
            // falls back to base plus number, e.g. "Plan3".
            if (result.IsEmpty())
            {
                result = baseFileName + currNum;
            }
            result = Path.Combine(outputPath, result);

            Tools.CreateDirectory(Path.GetDirectoryName(result)); // Sonderzeichen im Muster, welches eine unerwartete Ordnerstruktur bildet
            // The ".pdf" extension is added here, so the pattern itself should not include one.
            return Tools.GetNextFreeName(result, s => { return File.Exists(s); }, "-{0}", ".pdf");
        }

        /// <summary>
        /// Any exception from the map reset is discarded, so a call from a finally block never adds
        /// a new error.
        /// </summary>
        public void CleanUp() {
            try
            {
                if(MapInfoExporter != null)
                    MapInfoExporter.ResetMapInfo();
            }
            catch { }
        }
    }
}
