/*
 * Renders a report template to PDF, once per call of ExportReport. The constructor loads the
 * template into ReportDefinition. The first export expands the dynamic tablixes once and saves
 * that stage as an intermediate definition. Every export then reloads that file, resolves keywords
 * and image paths, fetches a table for each data set from the MapInfo exporter or an OLE DB
 * database, and saves the fully parsed definition into a numbered subfolder. That file goes to
 * ReportWriter with parameters matched from the prompts and with the fetched tables, is checked by
 * IsReadyForExport and is written as PDF. SelectNext moves later exports to the next subfolder.
 */
#region

using System;
using System.Linq;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using CynoDor.Data.Access;
using CynoDor.Extensions;
using CynoDor.MapAndReport.Tools.MapInfoExport;
using CynoDor.MapAndReport.Tools.SSRSExport.Keyword;
using CynoDor.Shared.Tools;
using Microsoft.ReportingServices.RdlObjectModel;

#endregion

namespace CynoDor.MapAndReport.Tools.SSRSExport {
    internal class ReportExporter {
        /// <summary>
        /// Set by the first export, so the tablix expansion and the intermediate save run only once
        /// per instance; later exports reuse _reportWithEditedData.
        /// </summary>
        private bool _updatedData = false;
        /// <summary>
        /// Index of the numbered output subfolder used by OutputFolder; it starts at 0 and only
        /// SelectNext increases it.
        /// </summary>
        private int _fileNum = 0;
        private string _outputPath;
        private string _reportWithEditedData = string.Empty;

        public bool KeepTemplateFiles { private get; set; }

        public string OutputPath {
            get {
                // Unless template files are kept, every read replaces any configured path with the
                // system temp folder. KeepTemplateFiles must therefore be true for an assigned
                // path to take effect.
                if (_outputPath.IsNullOrEmpty() || !KeepTemplateFiles)
                {
                    this._outputPath = Path.GetTempPath(); 
                }
                return _outputPath;
            }
            set { _outputPath = value; }
        }

        private string OutputFolder {
            get {
                // For example, OutputPath "C:\Out", OutputName "Report" and _fileNum 2 give
                // "C:\Out\Report\2".
                return Path.Combine(OutputPath, OutputName, _fileNum.ToString(CultureInfo.InvariantCulture));
            }
        }

        public string OutputName { private get; set; }

        public ReportDefinition ReportDefinition { get; }

        public List<string> ImagePaths { private get; set; }

        public ReportExporter( string templatePath, string outputPath = null )
        {
            ImagePaths = new List<string>();
            ReportDefinition = new ReportDefinition();
            OutputName = "Report";
            // The template is loaded before OutputPath is assigned, and OutputName stays "Report"
            // until a caller changes it.
            ReportDefinition.Load(templatePath);
            OutputPath = outputPath;
        }

        /// <summary>
        /// Adds at most one table per data set, and only for the MapInfo and OLEDB providers; a
        /// data set with any other provider gets no table, so the count and name checks in
        /// IsReadyForExport later fail for it.
        /// </summary>
        private void UpdateDataTables( MapInfoExporter mapInfoExporter )
        {
            foreach (var dataSet in ReportDefinition.Definition.DataSets)
            {
                DataTable dataTable = null;
                string dataProv = GetDataProvider( dataSet.Query.DataSource );

                switch (dataProv)
                {
                    case "MAPINFO":
                        var dataTablix = ReportDefinition.DynamicTablixes.FirstOrDefault( t => t.Tablix.DataSetName == dataSet.Name );
                        // -1 is passed when no dynamic tablix is bound to this data set.
                        int maxRows = dataTablix?.MaxRows ?? -1;

                        dataTable = mapInfoExporter.GetDataTable( dataSet.Query.CommandText.Value, maxRows, false, dataSet.Name );
                        if (dataTablix != null)
                        {
                            dataTablix.CurrentDataTable = dataTable; 
                        }
                        break;
                    case "OLEDB":
                        string conString = dataSet.Query.DataSource.ConnectionProperties.ConnectString.Value;
                        // The connection is built from this data source's own connect string, so
                        // each OLE DB data set opens its own AccDatabase.
                        var accSettings = new AccSettings( conString );
                        var accDatabase = new AccDatabase( accSettings );

                        dataTable = accDatabase.GetDataTable( dataSet.Name, dataSet.Query.CommandText.Value, true );
                        break;
                }

                if (dataTable != null)
                {
                    ReportDefinition.DataTables.AddUnique(dataTable); 
                }
            }
        }

        private string GetDataProvider( DataSource ds )
        {
            // A data source without connection properties, or with the provider
            // "System.Data.DataSet", counts as MapInfo data. Any other provider string is returned
            // unchanged, and UpdateDataTables handles only "OLEDB" among those.
            return ds.ConnectionProperties == null || ds.ConnectionProperties.DataProvider.IsEqual( "System.Data.DataSet", true ) ? "MAPINFO" : ds.ConnectionProperties.DataProvider;
        }

        public void SelectNext()
        {
            _fileNum++;
        }

        public void ExportReport( MapInfoExporter mapInfoExporter, string outputFilePath, List<Prompt> prompts )
        {
            // Both table lists are cleared so that tables from a previous export do not carry over
            // into this one.
            mapInfoExporter.DataTables.Clear();
            ReportDefinition.DataTables.Clear();

            string templatePath = ReportDefinition.TemplatePath; // Save former path because it is overwritten in ReportDefinition.Load(...)

            if (_updatedData == false)
            {
                ReportDefinition.ParseDynamicTablixes(mapInfoExporter);
                _updatedData = true;

                // This intermediate file sits directly under OutputName rather than in a numbered
                // folder, and every later export of this instance loads it.
                string reportPath = Path.Combine(OutputPath, OutputName, "Definition (Data keywords parsed).rdl");
                ReportDefinition.Save(reportPath);
                _reportWithEditedData = reportPath;
            }

            if (_reportWithEditedData.IsNullOrEmpty()) {
                throw new ErrorHandler.ReportParsingException("Die angegebene Templatedatei konnte nicht dupliziert und bearbeitet werden!");
            }

            // Reloading discards the keyword and image changes made by the previous export, so
            // each export starts again from the tablix-expanded state.
            ReportDefinition.Load(_reportWithEditedData); // Load the report with already parsed DynamicTablixes
	        ReportDefinition.ParseKeywords( mapInfoExporter, prompts, templatePath );
            ReportDefinition.UpdateImagePaths( ImagePaths, true );
			// Retrieve the final data after the dynamic tablix are modified 
			UpdateDataTables(mapInfoExporter);
            ReportDefinition.ResizeDynamicTablixes();

            // OutputFolder uses the current _fileNum, so an export without a preceding SelectNext
            // overwrites the definition saved in the same folder.
            CynoDor.Shared.Tools.InOut.CreateDirectory( OutputFolder );
            string modRepPath = Path.Combine( OutputFolder, "Definition (All keywords parsed).rdl" );
            ReportDefinition.Save( modRepPath );

            var repWriter = new ReportWriter();
            repWriter.Load( modRepPath );

            // Report parameters take the value of the prompt with their name.
            repWriter.Parameters.Clear();
            // Both lists are rebuilt from the definition, so that IsReadyForExport can compare
            // them against its parameters and data sets.
            repWriter.DataSources.Clear();

            foreach (var parameter in ReportDefinition.Definition.ReportParameters) {
                // A report parameter with no prompt of the same name gets a null value.
                repWriter.Parameters.Add(new Microsoft.Reporting.WinForms.ReportParameter(parameter.Name, prompts.FirstOrDefault(p => p.Name == parameter.Name)?.Value));
            }

            foreach (var dataTable in ReportDefinition.DataTables) {
                // Each data source takes its table's name, and IsReadyForExport matches these
                // names against the data set names.
                repWriter.DataSources.Add(new Microsoft.Reporting.WinForms.ReportDataSource(dataTable.TableName, dataTable));
            }

            try {
                if (IsReadyForExport(ReportDefinition, repWriter)) {
                    repWriter.ExportToPdf(outputFilePath);
                }
            } catch( Exception ex ) {
                // Failures from the readiness check and from rendering are both wrapped in the
                // same export exception, with the original kept as the inner exception.
                throw new ErrorHandler.ReportExportErrorException("Der Report konnte nicht exportiert werden!", ex);
            }
        }

        private bool IsReadyForExport( ReportDefinition repDefinition, ReportWriter repWriter )
        {
            // Runs every check and logs each problem to the console before throwing once at the
            // end, so the method either returns true or throws.
            bool imgPathOk = true, parameterOk = true, datasetOk = true;

            foreach (var img in repDefinition.Images) {
                // An image whose value converts to an empty string fails the check.
                if (string.IsNullOrEmpty(img.Value.ToString())) {
                    Console.WriteLine("Values of Image {0} is empty!", img.Name);
                    imgPathOk = false;
                }
            }

            // Counts are compared first, but the name loops below can still find a missing entry
            // when the counts match, for example when two data sources share one name.
            if (repDefinition.Definition.ReportParameters.Count != repWriter.Parameters.Count)
            {
				Console.WriteLine( "Parameters don't match!" );
                parameterOk = false;
            }

            if (repDefinition.Definition.DataSets.Count != repWriter.DataSources.Count) {
                Console.WriteLine("DataSets don't match!");
                datasetOk = false;
            }

	        if (!parameterOk || !datasetOk)
	        {
		        Console.WriteLine();
				Console.WriteLine("\t\t|    Template:\t|    Current:");
		        if (!parameterOk) {
			        Console.WriteLine("Parameters:\t|\t{0}\t|\t{1}", repDefinition.Definition.ReportParameters.Count, repWriter.Parameters.Count);
		        }
		        if (!datasetOk) {
			        Console.WriteLine("DataSets:\t|\t{0}\t|\t{1}", repDefinition.Definition.DataSets.Count, repWriter.DataSources.Count);
		        }
		        Console.WriteLine();
	        }

            foreach (var parameter in repDefinition.Definition.ReportParameters) {
                if (!repWriter.Parameters.Any( reportParameter => parameter.Name == reportParameter.Name )) {
                    Console.WriteLine( "Missing parameter: {0}", parameter.Name ); 
                    parameterOk = false;
                }
            }

            foreach (var dataSet in repDefinition.Definition.DataSets) {
                if (!repWriter.DataSources.Any( dataSource => dataSet.Name == dataSource.Name )) {
                    Console.WriteLine( "Missing dataSet: {0}", dataSet.Name );
                    datasetOk = false;
                }
            }

            if (!imgPathOk || !parameterOk || !datasetOk) {
                throw new ErrorHandler.ReportObjectNotReadyException( "Der Report kann nicht exportiert werden, es fehlen Daten oder Parameter!" );
            }

            return true;
        }
    }
}
