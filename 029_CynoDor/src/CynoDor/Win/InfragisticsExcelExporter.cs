/*
 * Exports data tables, whole data sets or grids into one Excel workbook held for the life of the
 * exporter, writes it to a file and can open that file. A caller first sets the target file with
 * one of the Initialize overloads, then calls CreateWorkbook one or more times, each call adding
 * worksheets to the same lazily created workbook, then calls Save and optionally ShowXlsFile. Only
 * the grid overload checks IsInitialized; the other steps just rely on FileName.
 */
#region

using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using System.Windows.Forms;
using CynoDor.Fehler;
using CynoDor.Resources;
using Infragistics.Excel;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinGrid.ExcelExport;

#endregion

namespace CynoDor.Win {
    //!<summary>Bereitstellung der Excelexport-Funktionalität</summary>
    public partial class InfragisticsExcelExporter {
        bool _isInitialized = false;
        string _FileName;
        Workbook _workBook;

        public bool IsInitialized { get { return _isInitialized; } }

        public string FileName {
            get { return _FileName; }
            set { _FileName = value; }
        }

        /// <summary>
        /// Creates the workbook on first use, so every CreateWorkbook call until the exporter is
        /// discarded adds to the same workbook.
        /// </summary>
        Workbook WorkBook {
            get {
                if (_workBook.IsNull())
                    _workBook = new Workbook();
                return _workBook;
            }
        }

        /// <summary>
        /// Sets FileName and the initialized flag only when the user confirms the dialog; on cancel
        /// both stay as they were.
        /// </summary>
        public void Initialize () {
            string DefaultSaveFileName = CynoDor.Resources.Resources.DLG_0390;
            SaveFileDialog.FileName = DefaultSaveFileName;
            if (SaveFileDialog.ShowDialog() == DialogResult.OK) {
                this.FileName = SaveFileDialog.FileName;
                _isInitialized = true;
            }
        }

        public void Initialize (string fName) {
            FileName = fName;
            _isInitialized = true;
        }

        private string GetColumnCaption (DataColumn col) {
            if (!String.IsNullOrEmpty(col.Caption))
                return col.Caption;
            else
                return col.ColumnName;
        }

        /// <summary>
        /// Columns of type object, byte[] or byte are removed from the passed DataTable itself, so
        /// the caller's table is changed. Sheet row 0 holds bold captions and data starts at sheet
        /// row 1.
        /// </summary>
        public void CreateWorkbook (DataTable dt) {
            string tableName = dt.TableName.Replace("_Wahl", "");
            Worksheet sheet = WorkBook.Worksheets.Add(tableName);

            bool rowsChanged = false;
            // rows is the last row index written, not a count: with 70000 rows it becomes 69999,
            // is clamped to 65534, and indices 0 to 65534 fill sheet rows 1 to 65535.
            int rows = dt.Rows.Count - 1;
            if (rows > 65534) {
                rows = 65534;
                rowsChanged = true;
            }

            List<string> remColumns = new List<string>();
            for (int j = 0; j <= dt.Columns.Count - 1; j++) {
                if (dt.Columns[j].DataType == typeof (object) || dt.Columns[j].DataType == typeof (byte[]) || dt.Columns[j].DataType == typeof (byte))
                    remColumns.Add(dt.Columns[j].ColumnName);
            }

            foreach (string colName in remColumns) {
                dt.Columns.Remove(colName);
            }

            for (int j = 0; j <= dt.Columns.Count - 1; j++) {
                WorksheetCell cell = sheet.Rows[0].Cells[j];
                cell.Value = GetColumnCaption(dt.Columns[j]);
                cell.CellFormat.Font.Bold = ExcelDefaultableBoolean.True;
            }

            // A "Pattern" extended property on the column takes precedence; otherwise only
            // DateTime columns get a format, built from the installed UI culture's short date and
            // long time patterns.
            for (int j = 0; j <= dt.Columns.Count - 1; j++) {
                if (dt.Columns[j].ExtendedProperties.ContainsKey("Pattern"))
                    sheet.Columns[j].CellFormat.FormatString = dt.Columns[j].ExtendedProperties["Pattern"].ToString();
                else if (dt.Columns[j].DataType == typeof (DateTime)) {
                    sheet.Columns[j].CellFormat.FormatString = System.Globalization.CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern + " " + System.Globalization.CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern;
                }
            }

            for (int i = 0; i <= rows; i++) {
                for (int j = 0; j <= dt.Columns.Count - 1; j++) {
                    if (dt.Columns[j].DataType != typeof (object)) {
                        sheet.Rows[i + 1].Cells[j].Value = dt.Rows[i][j];
                    }
                }
            }
            // Thrown only after the clamped rows are written, so the truncated sheet stays in the
            // workbook.
            if (rowsChanged)
                throw new InfoException(string.Format("Für die Tabelle [{0}] konnten nur 65536 Zeilen exportiert werden!", dt.TableName));
        }

        /// <summary>
        /// Runs the table overload for each table; InfoException messages are appended directly to
        /// one another and thrown together at the end, while any other exception stops the loop and
        /// propagates.
        /// </summary>
        public void CreateWorkbook (DataSet ds) {
            if (ds.Tables.Count == 0)
                throw new ArgumentException("DataSet needs to have at least one DataTable", "ds");

            StringBuilder sbMessages = new StringBuilder();
            foreach (DataTable dt in ds.Tables) {
                try {
                    CreateWorkbook(dt);
                } catch (Exception ex) {
                    if (ex is InfoException)
                        sbMessages.Append(ex.Message);
                    else
                        throw;
                }
            }
            if (sbMessages.Length > 0)
                throw new InfoException(sbMessages.ToString());
        }

        /// <summary>
        /// Does nothing unless an Initialize overload has succeeded. The grid's DataSource string
        /// gives the base name, made unique before the sheet is added and filled by the grid
        /// exporter.
        /// </summary>
        public void CreateWorkbook (UltraGrid uGrid) {
            if (IsInitialized) {
                string tableName = uGrid.DataSource.ToString().Replace("_Wahl", ""); //DataSource entspricht dem Tabellennamen
                string wkBookName = GetWorkSheetName(tableName);
                WorkBook.Worksheets.Add(wkBookName);
                UltraGridExcelExporter.Export(uGrid, WorkBook.Worksheets[wkBookName]);
            }
        }

        /// <summary>
        /// An IOException while writing, such as a locked file, is rethrown as a WarningException
        /// carrying the same message.
        /// </summary>
        public void Save () {
            if (!WorkBook.IsNull() && !FileName.IsEmpty()) {
                try {
                    WorkBook.Save(FileName);
                } catch (IOException ex) {
                    throw new WarningException(ex.Message);
                } catch (Exception) {
                    throw;
                }
            }
        }

        /// <summary>
        /// Hands the saved file to the shell, which opens it with the program registered for its
        /// extension.
        /// </summary>
        public void ShowXlsFile () {
            if (!FileName.IsEmpty())
                if (File.Exists(FileName))
                    System.Diagnostics.Process.Start(FileName);
        }

        /// <summary>
        /// Appends a rising counter until no sheet has the name: with sheets "Kunden" and
        /// "Kunden1", "Kunden" matches, becomes "Kunden1", matches again and becomes "Kunden2",
        /// which is returned.
        /// </summary>
        private string GetWorkSheetName (string tableName) {
            int i = 0;
            bool loop = true;
            string result = tableName;
            while (loop) {
                loop = false;
                for (int tNr = 0; tNr <= WorkBook.Worksheets.Count - 1; tNr++) {
                    if (WorkBook.Worksheets[tNr].Name == result) {
                        i += 1;
                        result = tableName + i;
                        loop = true;
                        break;
                    }
                }
            }
            return result;
        }
    }
}
