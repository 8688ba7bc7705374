/*
 * Moves DataTable contents to and from .xlsx files through EPPlus. SaveAsXlsx lays the table out
 * from cell A1, optionally with a bold header row and a hidden primary-key column. LoadFromXlsx
 * reads the first worksheet back, either into a given table by column position or into a new table
 * whose column names and types it takes from row 1.
 */
using System;
using System.IO;
using System.Linq;
using Microsoft.VisualBasic;

namespace CynoDor
{
    public class Xlsx
    {
        public Xlsx()
        {
        }


        /// <summary>
        /// Datatable in eine Excel Datei schreiben
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="dataTable"></param>
        /// <param name="overwrite">Überschreiben wenn die Datei existiert, wenn false nicht speichern</param>
        /// <param name="writeHeader">Writes the column names as header in the row 0</param>
        /// <param name="hidePrimaryKey">when hidePrimaryKey is true the column marked as primary key is not shown in excel</param>
        public static bool SaveAsXlsx(string filename, System.Data.DataTable dataTable, bool overwrite = true, bool writeHeader = true, bool hidePrimaryKey = true)
        {
            if (dataTable == null || string.IsNullOrEmpty(filename))
            {
                return false;
            }

            using (OfficeOpenXml.ExcelPackage excelPackage = new OfficeOpenXml.ExcelPackage())
            {
                OfficeOpenXml.ExcelWorksheet workSheet = excelPackage.Workbook.Worksheets.Add(string.IsNullOrEmpty(dataTable.TableName) ? "Sheet" : dataTable.TableName);

                // EPPlus columns are 1-based, and LoadFromDataTable writes the DataColumns in
                // order from A1, so colIndex is the sheet column of each DataColumn.
                int colIndex = 1;
                foreach (System.Data.DataColumn dataColumn in dataTable.Columns)
                {
                    // Only Int32 gets "0", and only Double or Decimal get "0.00"; other types,
                    // including Int64 and DateTime, keep the default format.
                    switch (Type.GetTypeCode(dataColumn.DataType))
                    {
                        case TypeCode.Int32: // Ganzzahlen
                            workSheet.Column(colIndex).Style.Numberformat.Format = "0";
                            break;

                        case TypeCode.Double:
                        case TypeCode.Decimal: // Dezimalzahlen
                            workSheet.Column(colIndex).Style.Numberformat.Format = "0.00";
                            break;
                    }

                    if (hidePrimaryKey)
                    {
                        // Only the first primary-key column is hidden, so with a composite key the
                        // other key columns stay visible.
                        System.Data.DataColumn col = dataTable.PrimaryKey.FirstOrDefault();
                        if (col != null && col.ColumnName == dataColumn.ColumnName)
                        {
                            workSheet.Column(colIndex).Hidden = true;
                        }
                    }

                    colIndex++;
                }

                if (writeHeader)
                {
                    workSheet.Row(1).Style.Font.Bold = true;
                }
                workSheet.Cells["A1"].LoadFromDataTable(dataTable, writeHeader);

                FileInfo fileOut = new FileInfo(filename);

                // The workbook is built before this check, so with overwrite false an existing
                // file returns false after that work and nothing is saved. Errors from Delete or
                // SaveAs are not caught and reach the caller.
                bool exists = fileOut.Exists;
                if (exists)
                {
                    if (overwrite)
                    {
                        fileOut.Delete();
                    }
                    else
                    {
                        return false;
                    }
                }
                excelPackage.SaveAs(fileOut);

                return true;
            }
        }


        /// <summary>
        /// Excel Datei in eine DataTable einlesen
        /// </summary>
        /// <param name="filename">Excel Datei, die eingelesen werden soll (xlsx)</param>
        /// <param name="dataTable">DataTable in das die Excel Daten kopiert werden sollen, wenn null dann 
        /// wird das Schema aus der Excel-Datei ausgelesen</param>
        /// <param name="hasHeader">sind die spaltennamen in der ersten Zeile? wenn false wird 
        /// des Spaltennamen "Column X" verwendet</param>
        /// <returns>Gibt ein DataTable mit den eingelesenen Daten zurück</returns>
        public static System.Data.DataTable LoadFromXlsx(string filename, System.Data.DataTable dataTable, bool hasHeader = true)
        {
            // A passed dataTable is filled in place and returned. Its columns are matched by
            // position: sheet column n goes to table column n-1, so the table needs at least as
            // many columns as the sheet's used range.
            using (OfficeOpenXml.ExcelPackage excelPackage = new OfficeOpenXml.ExcelPackage())
            {
                using (System.IO.FileStream reader = System.IO.File.OpenRead(filename))
                {
                    excelPackage.Load(reader);
                }
                OfficeOpenXml.ExcelWorksheet workSheet = excelPackage.Workbook.Worksheets.First();

                System.Data.DataTable workingDataTable = dataTable;
                if (workingDataTable == null)
                {
                    workingDataTable = new System.Data.DataTable();
                    workingDataTable.TableName = workSheet.Name;

                    foreach (OfficeOpenXml.ExcelRangeBase cell in workSheet.Cells[1, 1, 1, workSheet.Dimension.End.Column])
                    {
                        OfficeOpenXml.Style.ExcelNumberFormat numFormat = cell.Style.Numberformat;
                        Type t = typeof(String);
                        // Column types come from the number format of the row 1 cell, even when
                        // that row is the header. ID 1 with format "0" gives int, other ID 1
                        // formats give float, ID 5 gives DateTime, and all other IDs give String.
                        switch (numFormat.NumFmtID)
                        {
                            case 0: // General
                                break;

                            case 1: // 0 (Integer)
                                t = (numFormat.Format.Trim() == "0" ? typeof(int) : typeof(float));
                                break;
                            
                            case 2: // 0.00
                            case 3: // #,##0
                            case 4: // #,##0.00
                                break;
                            
                            case 5:
                                t = typeof(DateTime);
                                break;
                        }
                        // Without a header, columns are named by sheet column number, e.g. "Column
                        // 1". With a header, the cell text is the name, so duplicate header texts
                        // make Columns.Add throw.
                        workingDataTable.Columns.Add(!hasHeader ? string.Format("Column {0}", cell.Start.Column) : cell.Text, t);
                    }
                }

                // Row 1 is skipped when it holds the header, which matches SaveAsXlsx with
                // writeHeader true.
                int startRow = (!hasHeader ? 1 : 2);
                for (int i = startRow; i <= workSheet.Dimension.End.Row; i++)
                {
                    OfficeOpenXml.ExcelRange wsRow = workSheet.Cells[i, 1, i, workSheet.Dimension.End.Column];
                    System.Data.DataRow row = workingDataTable.NewRow();
                    foreach (OfficeOpenXml.ExcelRangeBase cell in wsRow)
                    {
                        // Null or empty values become DBNull. In DateTime columns a double is read
                        // as an OLE Automation date, where the whole part counts days and the
                        // fraction is the time of day, e.g. .5 is noon. Other values are stored as
                        // read and converted by the DataRow, which throws when they don't fit the
                        // column type.
                        row[cell.Start.Column - 1] = (cell.Value != null && cell.Value.ToString() != "" ? (workingDataTable.Columns[cell.Start.Column - 1].DataType == typeof(DateTime) && cell.Value is double ? DateTime.FromOADate((double)cell.Value) : cell.Value) : DBNull.Value);
                    }
                    // Every sheet row up to Dimension.End.Row is added, blank ones included.
                    workingDataTable.Rows.Add(row);
                }

                return workingDataTable;
            }
        }
    }
}
