using System;
using System.Data;
using System.IO;
using CynoDor.Shared.Error;
using OfficeOpenXml;
using OfficeOpenXml.Style;
using System.Linq;
using System.Globalization;

namespace CynoDor.Shared.Tools
{
    public partial class Xlsx
    {
        /// <summary>
        /// Overwrite deletes an existing file, DoNotOverwrite leaves it and fails, Append adds a
        /// new worksheet to the existing workbook.
        /// </summary>
        public enum WritingType { Overwrite, DoNotOverwrite, Append }

        /// <summary>
        /// Saves the content from an <see cref="System.Data.DataTable"/> as an  XLSX file using EPPlus. The headings are taken from all columns of the table.
        /// In addition, the format of number and date columns is captured and given to the XLSX cells.
        /// Number and date columns can be customized as well using the extended property "Pattern" in the DataColumns.
        /// </summary>
        /// <param name="filename">Filename of the output file</param>
        /// <param name="dataTable"><see cref="System.Data.DataTable"/> containing the data</param>
        /// <param name="overwrite">Overwrite existing files?</param>
        /// <param name="writeHeader">Writes the column captions as header to the sheet?</param>
        /// <param name="hidePrimaryKey">Hides the column of the first primary key</param>
        public static bool SaveAsXlsx(string filename, DataTable dataTable, bool overwrite = true, bool writeHeader = true, bool hidePrimaryKey = true)
        {
            return SaveAsXlsx(filename, dataTable, overwrite ? WritingType.Overwrite : WritingType.DoNotOverwrite, writeHeader, hidePrimaryKey);
        }

        /// <summary>
        /// Saves a <see cref="System.Data.DataTable"/> as an XLSX file.
        /// </summary>
        /// <param name="filename">Filename of the target XLSX file</param>
        /// <param name="dataTable"><see cref="System.Data.DataTable"/> to save as XLSX</param>
        /// <param name="mode">See <see cref="WritingType"/> for further information.</param>
        /// <param name="writeHeader">Write headers?</param>
        /// <param name="hidePrimaryKey">Hide primary keys?</param>
        /// <returns>True if the file could be saved otherwise false</returns>
        public static bool SaveAsXlsx(string filename, DataTable dataTable, WritingType mode, bool writeHeader = true, bool hidePrimaryKey = true)
        {
            // Returns false for a null table or empty filename instead of throwing.
            if (dataTable == null || string.IsNullOrEmpty(filename)) return false;
            FileInfo existingFile = new FileInfo(filename);
            if (existingFile.Exists)
                switch (mode)
                {
                    // The file is deleted before the package opens it, so the new workbook starts
                    // empty rather than gaining another sheet.
                    case WritingType.Overwrite: existingFile.Delete(); break;
                    case WritingType.DoNotOverwrite: return false;
                }
            // For Append the package opens the existing file, so the sheet below is added next to
            // the ones already there.
            using (ExcelPackage package = new ExcelPackage(existingFile))
            {
                // The sheet is named after the table ("Sheet" without a name); a name already used
                // by a sheet in an appended file gets " (2)", " (3)", ... within the 31 characters
                // a sheet name keeps.
                var baseName = string.IsNullOrEmpty(dataTable.TableName) ? "Sheet" : dataTable.TableName;
                if (baseName.Length > 31)
                    baseName = baseName.Substring(0, 31);
                var sheetName = baseName;
                for (int n = 2; package.Workbook.Worksheets[sheetName] != null; n++)
                {
                    var suffix = $" ({n})";
                    sheetName = baseName.Substring(0, Math.Min(baseName.Length, 31 - suffix.Length)) + suffix;
                }
                var ws = package.Workbook.Worksheets.Add(sheetName);
                int i = 1;
                foreach (DataColumn tc in dataTable.Columns)
                {
                    // A "Pattern" extended property wins over the type-based format, and then the
                    // key column is never hidden.
                    if (tc.ExtendedProperties.ContainsKey("Pattern"))
                        ws.Column(i).Style.Numberformat.Format = tc.ExtendedProperties["Pattern"].ToString();
                    else
                    {
                        // Only Int32, Double, Decimal and DateTime get a format; other types keep
                        // the default.
                        switch (Type.GetTypeCode(tc.DataType))
                        {
                            case TypeCode.Int32: ws.Column(i).Style.Numberformat.Format = "0"; break;
                            case TypeCode.Double:
                            case TypeCode.Decimal: ws.Column(i).Style.Numberformat.Format = "0.00"; break;
                            // The date format follows the installed UI culture, so the same table
                            // saves differently on differently configured machines.
                            case TypeCode.DateTime: ws.Column(i).Style.Numberformat.Format = CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern + " " + CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern; break;
                        }
                        // Only the first primary key column is compared, by name.
                        if (hidePrimaryKey && dataTable.PrimaryKey.FirstOrDefault()?.ColumnName == tc.ColumnName)
                            ws.Column(i).Hidden = true;
                    }
                    i++;
                }
                // Row 1 is bolded before loading, so without a header the first data row stays
                // plain.
                if (writeHeader)
                    ws.Row(1).Style.Font.Bold = true;
                // Formats are set on whole columns first so the loaded cells take them.
                ws.Cells["A1"].LoadFromDataTable(dataTable, writeHeader);
                package.Save();
            }
            return true;
        }

        /// <summary>
        /// Loads an XLSX worksheet to a <see cref="System.Data.DataTable"/>
        /// </summary>
        /// <param name="filename">Input filename of the XLSX file</param>
        /// <param name="dataTable">Use an existing DataTable</param>
        /// <param name="hasHeader">Flag if the XLSX has a headline</param>
        /// <returns>The <see cref="System.Data.DataTable"/> containing the data of the first worksheet</returns>
        public static DataTable LoadFromXlsx(string filename, DataTable dataTable, bool hasHeader = true)
        {
            using (ExcelPackage package = new ExcelPackage())
            {
                using (FileStream stream = File.OpenRead(filename))
                    package.Load(stream);
                // Only the first worksheet is read; the others are ignored.
                var ws = package.Workbook.Worksheets.First(); // Take first sheet
                // A passed table is filled as it stands; its columns must match the sheet's column
                // order and count.
                var dt = dataTable ?? new DataTable() { TableName = ws.Name };
                // Create columns
                if (dataTable == null)
                    foreach (var cell in ws.Cells[1, 1, 1, ws.Dimension.End.Column])
                    {
                        var format = cell.Style.Numberformat;
                        Type t = typeof(string);
                        // The type is guessed from the first row's number format: format 1 with
                        // pattern "0" gives Int32, otherwise Single; format 5 gives DateTime,
                        // everything else string.
                        switch (format.NumFmtID)
                        {
                            case 1: t = (format.Format.Trim() == "0") ? typeof(Int32) : typeof(Single); break;
                            case 5: t = typeof(DateTime); break;
                        }
                        dt.Columns.Add(hasHeader ? cell.Text : $"Column {cell.Start.Column}", t);
                    }
                // With a header, data starts at row 2.
                int i = hasHeader ? 2 : 1;
                // Load data
                for (; i <= ws.Dimension.End.Row; i++)
                {
                    var range = ws.Cells[i, 1, i, ws.Dimension.End.Column];
                    DataRow newRow = dt.NewRow();

                    // Cell column 1 maps to table column 0; empty cells become DBNull.
                    foreach (var cell in range)
                        newRow[cell.Start.Column - 1] = string.IsNullOrEmpty(cell.Value?.ToString()) ? DBNull.Value : (dt.Columns[cell.Start.Column - 1].DataType == typeof(DateTime) && cell.Value is double ? DateTime.FromOADate((double)cell.Value) : cell.Value);

                    dt.Rows.Add(newRow);
                }
                return dt;
            }
        }
    }
}
