using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using OfficeOpenXml;

namespace CynoDor.Shared.Tools {

	public class Xlsx {

		#region xlsx-Writer

		/// <summary>
		/// Saves a DataTable as Excel file.
		/// </summary>
		/// <param name="filename">A name for the Excel file.</param>
		/// <param name="dataTable">A datatable to export.</param>
		/// <param name="overwrite">if true: overwrite an existing file</param>
		/// <param name="writeHeader"></param>
		/// <param name="hidePrimaryKey">if the data table contains a primary key: hide it in Excel</param>
		/// <returns>True if successful</returns>
		public static bool SaveAsXlsx(string filename, DataTable dataTable, bool overwrite = true, bool writeHeader = true, bool hidePrimaryKey = true) {
			return SaveAsXlsx(filename, dataTable, overwrite ? WritingType.Overwrite : WritingType.DoNotOverwrite, writeHeader, hidePrimaryKey);
		}

		public enum WritingType {
			Overwrite,
			DoNotOverwrite,
			Append
		}

		/// <summary>
		/// Saves a DataTable as Excel file.
		/// </summary>
		/// <param name="filename">A name for the Excel file.</param>
		/// <param name="dataTable">A datatable to export.</param>
		/// <param name="mode">a WritingType enum object to set the writing mode: overwrite, no-overwrite or append? </param>
		/// <param name="writeHeader">Add a header with column-names</param>
		/// <param name="hidePrimaryKey">if the data table contains a primary key: hide it in Excel</param>
		/// <returns>True if successful</returns>
		public static bool SaveAsXlsx(string filename, DataTable dataTable, WritingType mode, bool writeHeader = true, bool hidePrimaryKey = true) {
			if ((dataTable == null) || string.IsNullOrEmpty(filename)) return false;

			var xlsxFile = new FileInfo(filename);

			if (xlsxFile.Exists) {
				switch (mode) {
				case WritingType.Overwrite:
					xlsxFile.Delete();
					break;
				case WritingType.DoNotOverwrite:
					return false;
				}
			}


			using (var xlsxPackage = new ExcelPackage(xlsxFile)) {
				var sheetName = string.IsNullOrEmpty(dataTable.TableName) ? "Sheet" : dataTable.TableName;
				// A sheet name keeps at most 31 characters, so the number added to a name already
				// taken goes within them.
				if (sheetName.Length > 31) sheetName = sheetName.Substring(0, 31);
				var baseSheetName = sheetName;
				int sheetNumber = 1;
				while (xlsxPackage.Workbook.Worksheets[sheetName] != null) {
					sheetNumber++;
					var suffix = " (" + sheetNumber + ")";
					sheetName = baseSheetName.Substring(0, Math.Min(baseSheetName.Length, 31 - suffix.Length)) + suffix;
				}
				var worksheet = xlsxPackage.Workbook.Worksheets.Add(sheetName);
				int i = 1;
				foreach (DataColumn dColumn in dataTable.Columns) {
					if (dColumn.ExtendedProperties.ContainsKey("Pattern")) {
						worksheet.Column(i).Style.Numberformat.Format = dColumn.ExtendedProperties["Pattern"].ToString();
					} else {
						switch (Type.GetTypeCode(dColumn.DataType)) {
						case TypeCode.Int32:
							worksheet.Column(i).Style.Numberformat.Format = "0";
							break;
						case TypeCode.Double:
						case TypeCode.Decimal:
							worksheet.Column(i).Style.Numberformat.Format = "0.00";
							break;
						case TypeCode.DateTime:
							worksheet.Column(i).Style.Numberformat.Format = CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern + " " + CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern;
							break;
						}

						if (hidePrimaryKey) {
							var primaryKey = dataTable.PrimaryKey.FirstOrDefault();
							if ((primaryKey != null) && (primaryKey.ColumnName == dColumn.ColumnName)) {
								worksheet.Column(i).Hidden = true;
							}
						}
					}
					i++;
				}
				// Set Header bold
				if (writeHeader) {
					worksheet.Row(1).Style.Font.Bold = true;
				}

				worksheet.Cells["A1"].LoadFromDataTable(dataTable, writeHeader);

				xlsxPackage.Save();
			}
			return true;
		}

		public class XlsxExporter {
			public XlsxExporter() {
				Filename = InOut.GetNextFreeFilename(Path.Combine(Path.GetTempPath(), "Export"), "xlsx", true);
			}

			public string Filename { get; set; }
			public void Add(DataTable table) {
				if (table == null) return;
				try {
					SaveAsXlsx(Filename, table, WritingType.Append);
				}
				catch (Exception ex) {
					new Error.Message().Show(ex);
				}
			}
			public void Add(IEnumerable<DataTable> tables) {
				foreach (var table in tables)
					Add(table);
			}
			/// <summary>
			/// Adds the tables as worksheets, with or without a header row and the primary key columns (029 relation exporter).
			/// </summary>
			public void Add(IEnumerable<DataTable> tables, bool writeHeader, bool hidePrimaryKey) {
				foreach (var table in tables) {
					if (table == null) continue;
					try {
						SaveAsXlsx(Filename, table, WritingType.Append, writeHeader, hidePrimaryKey);
					}
					catch (Exception ex) {
						new Error.Message().Show(ex);
					}
				}
			}
			public void OpenFile() {
				if (!File.Exists(Filename)) return;
				Process.Start(Filename);
			}
		}

		#endregion

		#region xlsx-Reader

		/// <summary>
		/// Load data from xlsx-file into a data-table.
		/// </summary>
		/// <param name="filename">The source xlsx-file</param>
		/// <param name="dataTable">An empty datatable - may containt columns and could already contain data which will be overwritten.</param>
		/// <param name="hasHeader">If the data-table already contains columns: Does the xlsx-file already contain a header row?</param>
		/// <returns>A dataTable with: A (new or existing) dataTable with data</returns>
		public static DataTable LoadFromXlsx(string filename, DataTable dataTable, bool hasHeader = true) {
			using (var xlsxPackage = new ExcelPackage())
			{
				using (var fs = File.OpenRead(filename))
				{
					xlsxPackage.Load(fs);
				}

				var worksheet = xlsxPackage.Workbook.Worksheets.First();

				DataTable resultTable = dataTable;

				//##### fill header #####
				if (resultTable == null) {
					resultTable = new DataTable { TableName = worksheet.Name };
					foreach (var cHeader in worksheet.Cells[1, 1, 1, worksheet.Dimension.End.Column]) {
						var numFormat = cHeader.Style.Numberformat;
						var dColumn = typeof(String);
						switch (numFormat.NumFmtID) {
						case 1:
							dColumn = (numFormat.Format.Trim() == "0") ? typeof(int) : typeof(float);
							break;
						case 5:
							dColumn = typeof(DateTime);
							break;
						case 0:
							break;
						}
						resultTable.Columns.Add(hasHeader ? cHeader.Text : String.Format("Column {0}", cHeader.Start.Column), dColumn);
					}
				}

				//##### fill table-content #####
				for (int row = (hasHeader ? 2 : 1); row <= worksheet.Dimension.End.Row; row++) {
					var line = worksheet.Cells[@row, 1, @row, worksheet.Dimension.End.Column];
					var dataRow = resultTable.NewRow();
					foreach (var cell in line) {
						dataRow[cell.Start.Column - 1] = string.IsNullOrEmpty(cell.Value?.ToString()) ? DBNull.Value : (resultTable.Columns[cell.Start.Column - 1].DataType == typeof(DateTime) && cell.Value is double ? DateTime.FromOADate((double)cell.Value) : cell.Value);
					}
					resultTable.Rows.Add(dataRow);
				}
				return resultTable;
			}
		}

		#endregion
	}
}
