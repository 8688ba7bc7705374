using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using CynoDor.Shared.Error;

namespace CynoDor.Shared.Tools
{
    public partial class Xlsx
    {
        /// <summary>
        /// A tool class for export of DataTables to XLSX
        /// </summary>
        public class XlsxExporter
        {
            /// <summary>
            /// Constructor
            /// </summary>
            public XlsxExporter()
            {
                // Each exporter gets its own free file name in the temp folder, so several exports
                // do not collide.
                Filename = InOut.GetNextFreeFilename(Path.Combine(Path.GetTempPath(), "Export"), "xlsx", true);
            }

            /// <summary>
            /// Name of the result file
            /// </summary>
            public string Filename { get; set; }

            /// <summary>
            /// Adds a <see cref="DataTable"/> to the resulting XLSX file
            /// </summary>
            /// <param name="table">Table to add as a new worksheet</param>
            public void Add(DataTable table)
            {
                if (table == null) return;
                try
                {
                    // Append makes each table a new sheet in the same file, created by the first
                    // call.
                    SaveAsXlsx(Filename, table, WritingType.Append, true);
                }
                catch (System.Exception e)
                {
                    // Errors are shown to the user and swallowed, so later tables are still added.
                    new Message().Show(e);
                }
            }

            /// <summary>
            /// Adds multiple <see cref="DataTable"/>s to the resulting XLSX file
            /// </summary>
            /// <param name="tables">Tables to add as new worksheets</param>
            public void Add(IEnumerable<DataTable> tables)
            {
                // A null table inside the sequence is skipped by the single-table overload.
                foreach (DataTable table in tables) Add(table);
            }

            /// <summary>
            /// Opens the resulting XLSX file
            /// </summary>
            public void OpenFile()
            {
                // Nothing is opened if no table was ever saved.
                if (!File.Exists(Filename)) return;
                // Opens the file with the program associated with the extension.
                Process.Start(Filename);
            }
        }
    }
}
