/*
 * Moves DataTables to and from .xlsx workbooks through EPPlus. SaveAsXlsx adds one worksheet for
 * each call, sets column formats from the column's data type or a "Pattern" extended property, and
 * then loads the rows starting at A1. LoadFromXlsx reads the first worksheet back into a given
 * table or into a new one whose columns come from row 1. XlsxExporter keeps one temp file name and
 * calls SaveAsXlsx in Append mode, so each table it gets becomes another sheet in the same
 * workbook, which OpenFile then starts.
 */
using CynoDor.Shared.Error;
using OfficeOpenXml;
using OfficeOpenXml.Style;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;

namespace CynoDor.Shared.Tools
{
    public class Xlsx
    {
        /// <summary>
        /// Maps the flag onto a mode: true means Overwrite and false means DoNotOverwrite, so
        /// Append can only be requested through the other overload.
        /// </summary>
        public static bool SaveAsXlsx(string filename, DataTable dataTable, bool overwrite = true, bool writeHeader = true, bool hidePrimaryKey = true)
        {
            return SaveAsXlsx(filename, dataTable, overwrite ? WritingType.Overwrite : WritingType.DoNotOverwrite, writeHeader, hidePrimaryKey);
        }
        /// <summary>
        /// Returns false for a null table, an empty file name, or an existing file under
        /// DoNotOverwrite. The switch does not handle Append, so an existing file is opened as it
        /// is and the new sheet is added next to its sheets.
        /// </summary>
        public static bool SaveAsXlsx(string filename, DataTable dataTable, WritingType mode, bool writeHeader = true, bool hidePrimaryKey = true)
        {
            if (dataTable == null || string.IsNullOrEmpty(filename))
                return false;

            var fi = new FileInfo(filename);
            if (fi.Exists)
            {
                switch (mode)
                {
                    case WritingType.Overwrite:
                        fi.Delete();
                        break;
                    case WritingType.DoNotOverwrite:
                        return false;
                }
            }

            using (var excelPackage = new ExcelPackage(fi))
            {
                var sheetName = string.IsNullOrWhiteSpace(dataTable.TableName) ? "Sheet" : dataTable.TableName;
                // A sheet name keeps at most 31 characters, so the number added to a name already
                // taken goes within them.
                if (sheetName.Length > 31)
                    sheetName = sheetName.Substring(0, 31);
                var baseName = sheetName;
                // Names are compared without regard to case. If "Orders" is taken, the loop tries
                // "Orders (2)", then "Orders (3)"; for a 31-character base name with the
                // 4-character suffix " (2)", the base is cut to 27 characters.
                for (int n = 2; excelPackage.Workbook.Worksheets.Any(w => string.Equals(w.Name, sheetName, StringComparison.OrdinalIgnoreCase)); n++)
                {
                    var suffix = string.Format(" ({0})", n);
                    sheetName = baseName.Substring(0, Math.Min(baseName.Length, 31 - suffix.Length)) + suffix;
                }

                var sheet = excelPackage.Workbook.Worksheets.Add(sheetName);

                // Column numbers are 1-based, which matches the order in which LoadFromDataTable
                // writes columns from A1.
                int colNumber = 1;
                foreach (DataColumn col in dataTable.Columns)
                {
                    // A Pattern property replaces the type-based format, and because primary-key
                    // hiding sits in the else branch, a column with a Pattern is never hidden.
                    if (col.ExtendedProperties.ContainsKey("Pattern"))
                    {
                        sheet.Column(colNumber).Style.Numberformat.Format = col.ExtendedProperties["Pattern"].ToString();
                    }
                    else
                    {
                        switch (Type.GetTypeCode(col.DataType))
                        {
                            case TypeCode.Int32:
                                sheet.Column(colNumber).Style.Numberformat.Format = "0";
                                break;
                            case TypeCode.Single:
                            case TypeCode.Double:
                                sheet.Column(colNumber).Style.Numberformat.Format = "0.00";
                                break;
                            case TypeCode.DateTime:
                                // The date format follows the machine's installed UI culture, so
                                // the same file can show dates differently depending on where it
                                // was written.
                                sheet.Column(colNumber).Style.Numberformat.Format = string.Format("{0} {1}", CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern,
                                                                                                       CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern);
                                break;
                        }

                        if (hidePrimaryKey)
                        {
                            // Only the first primary-key column is hidden; other columns of a
                            // compound key stay visible.
                            var pmk = dataTable.PrimaryKey.FirstOrDefault();
                            if (pmk != null && pmk.ColumnName == col.ColumnName)
                                sheet.Column(colNumber).Hidden = true;
                        }
                    }
                    colNumber++;
                }

                // Row 1 is bolded ahead of loading; the style stays on the row when the header
                // text is written into it.
                if (writeHeader)
                    sheet.Row(1).Style.Font.Bold = true;

                // When writeHeader is true the column names fill row 1 and the data starts in row
                // 2; otherwise the data starts in row 1.
                sheet.Cells["A1"].LoadFromDataTable(dataTable, writeHeader);

                excelPackage.Save();
            }
            return true;
        }

        /// <summary>
        /// Reads only the first worksheet. A given dataTable keeps its own columns and gets the
        /// rows appended, matched by position, so the sheet must not have more columns than the
        /// table. With null, columns are built from row 1.
        /// </summary>
        public static DataTable LoadFromXlsx(string filename, DataTable dataTable, bool hasHeader = true)
        {
            using (var excelPackage = new ExcelPackage())
            {
                using (var stream = File.OpenRead(filename))
                    excelPackage.Load(stream);

                var sheet = excelPackage.Workbook.Worksheets.First();

                var table = dataTable;
                if( table == null)
                {
                    table = new DataTable()
                    { TableName = sheet.Name };

                    foreach (var cell in sheet.Cells[1, 1, 1, sheet.Dimension.End.Column])
                    {
                        var style = cell.Style.Numberformat;
                        var type = typeof(string);

                        // Only ID 1 and ID 5 change the type; ID 1 gives int when the format text
                        // is exactly "0" and float otherwise, ID 5 gives DateTime, and every other
                        // ID leaves the column as string.
                        switch (style.NumFmtID)
                        {
                            case 0:
                                break;
                            case 1:
                                type = style.Format.Trim() == "0" ? typeof(int) : typeof(float);
                                break;
                            case 2:
                                break;
                            case 3:
                                break;
                            case 4:
                                break;
                            case 5:
                                type = typeof(DateTime);
                                break;
                        }

                        // Without a header the cells of row 1 name nothing, so columns are named
                        // by position, such as "Column 3".
                        table.Columns.Add(hasHeader ? cell.Text : string.Format("Column {0}", cell.Start.Column), type);
                    }
                }

                // With a header, row 1 already defined the columns and is skipped here.
                for (int i = hasHeader ? 2 : 1; i <= sheet.Dimension.End.Row; i++)
                {
                    var row = sheet.Cells[i, 1, i, sheet.Dimension.End.Column];
                    var newRow = table.NewRow();
                    // Empty cells become DBNull. In DateTime columns a double is read as an OLE
                    // Automation date, so 45000.5 becomes noon of that day. Indexing by
                    // Start.Column - 1 ties sheet column A to table column 0.
                    foreach (var cell in row)
                        newRow[cell.Start.Column - 1] = string.IsNullOrEmpty(cell.Value?.ToString()) ? System.DBNull.Value : (table.Columns[cell.Start.Column - 1].DataType == typeof(DateTime) && cell.Value is double ? DateTime.FromOADate((double)cell.Value) : cell.Value);

                    table.Rows.Add(newRow);
                }
                
                return table;
            }
        }

        /// <summary>
        /// Gathers several tables into one workbook, one sheet for each table, under a single file
        /// name chosen once when the exporter is built.
        /// </summary>
        public class XlsxExporter
        {
            public XlsxExporter()
            {
                // The file name comes from InOut.GetNextFreeFilename, with "Export" in the temp
                // folder as the base and xlsx as the extension.
                Filename = InOut.GetNextFreeFilename(Path.Combine(Path.GetTempPath(), "Export"), "xlsx", true);
            }

            public string Filename { get; set; }

            public void Add(DataTable table)
            {
                if (table == null)
                    return;

                try
                {
                    // Append keeps the sheets written earlier, and tables with the same name
                    // receive numbered sheet names.
                    SaveAsXlsx(Filename, table, WritingType.Append);
                }
                catch (Exception ex)
                {
                    // The exception is shown instead of rethrown, so Add(IEnumerable) goes on to
                    // the next table after a failure.
                    new Message().Show(ex);
                }
            }

            public void Add(IEnumerable<DataTable> tables)
            {
                foreach (var table in tables)
                    Add(table);
            }

            public void OpenFile()
            {
                // OpenFile does nothing until at least one table has been saved.
                if (!File.Exists(Filename))
                    return;

                System.Diagnostics.Process.Start(Filename);
            }
        }

        public enum WritingType
        {
            Overwrite, DoNotOverwrite, Append
        }
    }
}
