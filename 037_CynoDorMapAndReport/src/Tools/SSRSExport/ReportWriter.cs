/*
 * Wraps a LocalReport for PDF output: Load reads an RDL file, callers fill DataSources and
 * Parameters, and ExportToPdf pushes both into the report and renders it. Rendering either returns
 * one byte array that is written to the target file, or calls CreateStream to open one file per
 * requested stream, whose contents are then copied in order into the target file.
 */
#region

using Microsoft.Reporting.WinForms;

using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

#endregion

namespace CynoDor.MapAndReport.Tools.SSRSExport
{
    internal class ReportWriter
    {
        /// <summary>
        /// Filled by CreateStream during stream-based rendering; ExportToPdf creates it just before
        /// that render and closes each entry afterwards.
        /// </summary>
        private IList<Stream> _mStreams;

        private LocalReport LocalReport { get; set; }

        // Properties
        public List<ReportDataSource> DataSources { get; private set; }

        public List<ReportParameter> Parameters { get; private set; }

        // Constructor
        public ReportWriter() {
            LocalReport = new LocalReport();
            DataSources = new List<ReportDataSource>();
            Parameters = new List<ReportParameter>();
        }

        public void Load( string definitionPath )
        {
            using (var xml = new StreamReader(definitionPath))
            {
                if (LocalReport == null)
                {
                    LocalReport = new LocalReport(); 
                }

                LocalReport.LoadReportDefinition(xml);
                // Set after loading so that image items may reference files outside the report.
                LocalReport.EnableExternalImages = true;
            }

            if (Parameters == null) {
                Parameters = new List<ReportParameter>();
            }

            if (DataSources == null) {
                DataSources = new List<ReportDataSource>();
            }
        }

        private Stream CreateStream( string name, string fileNameExtension, Encoding encoding, string mimeType, bool willSeek )
        {
            // Each stream is a file named from the renderer's name plus the extension, created or
            // truncated. A name without a directory resolves against the current directory.
            var stream = new FileStream( name + "." + fileNameExtension, FileMode.Create );
            this._mStreams.Add( stream );

            return stream;
        }

        public bool ExportToPdf( string outputFilePath, bool useByteArray = true )
        {
            // Parameters are set and all data sources replaced on each call, so the render uses
            // the lists exactly as they stand now.
            LocalReport.SetParameters( Parameters );
            LocalReport.DataSources.Clear();
            foreach (var dataSource in DataSources) {
                LocalReport.DataSources.Add(dataSource);
            }

            Warning[] warnings;
            // A null device info leaves the PDF rendering settings at their defaults.
            string deviceInfo = null;
            if (useByteArray) {
                byte[] bytes;
                string[] streams;

                string mimeType, encoding, filename_ext;

                bytes = LocalReport.Render("PDF", deviceInfo, out mimeType, out encoding, out filename_ext, out streams, out warnings);

                try {
                    using (var fs = new FileStream(outputFilePath, FileMode.Create)) {
                        fs.Write(bytes, 0, bytes.Length);
                        fs.Close();
                    }
                } catch (Exception ex) {
                    // A failed file write is shown through ErrorHandler and reported as false
                    // rather than thrown; errors from Render itself are not caught here.
                    ErrorHandler.Show(ex);
                    return false;
                }
            } else {
                this._mStreams = new List<Stream>();
                LocalReport.Render("PDF", deviceInfo, this.CreateStream, out warnings);

                try {
                    using (var stream = new FileStream(outputFilePath, FileMode.Create)) {
                        foreach (var mStream in _mStreams) {
                            // Each stream is rewound so that it is copied from its start after the
                            // renderer has written to it.
                            mStream.Seek(0, SeekOrigin.Begin);
                            mStream.CopyTo(stream);
                        }
                    }
                } catch (Exception ex) {
                    ErrorHandler.Show(ex);
                    return false;
                } finally {
                    // The per-stream files are closed in every case, but they are not deleted from
                    // disk.
                    foreach (var mStream in _mStreams) { mStream.Close(); }
                }
            }

            return true;
        }
    }
}
