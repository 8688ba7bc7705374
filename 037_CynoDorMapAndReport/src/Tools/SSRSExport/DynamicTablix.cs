/*
 * Builds an SSRS RDL tablix that takes the place of a textbox, with one column per DataTable
 * column, a header row that repeats on each page and a details row bound to the data set fields.
 * The constructor copies the textbox's position, size and style. It also works out a row height
 * from the textbox's largest font, padding and border, and from that a row limit. ItemOnReport
 * hands out either the tablix itself or, when the textbox cannot grow, a deep copy wrapped in a
 * rectangle sized for the borders. AdjustSize needs CurrentDataTable assigned first; it fits
 * numeric and date columns to their text and shares the leftover width among the other columns.
 */
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Microsoft.ReportingServices.RdlObjectModel;
using Rectangle = Microsoft.ReportingServices.RdlObjectModel.Rectangle;
using TextBox = Microsoft.ReportingServices.RdlObjectModel.Textbox;
using Tablix = Microsoft.ReportingServices.RdlObjectModel.Tablix;

namespace CynoDor.MapAndReport.Tools.SSRSExport
{
    class DynamicTablix
    {
        public Tablix Tablix { get; private set; }

        /// <summary>
        /// Built anew on every read when the textbox cannot grow, so each call returns a separate
        /// rectangle holding a separate tablix copy; the stored Tablix is never changed here.
        /// </summary>
        public ReportItem ItemOnReport
        {
            get
            {
                if (!_parentTextbox.CanGrow)
                {
                    var reportElement = new Rectangle {Name = "Rectangle_" + Tablix.Name};

                    ReportSize borderWidth = Tablix.Style.Border != null ? Tablix.Style.Border.Width.Value : new ReportSize(0, SizeTypes.Point);

                    // A zero border width is treated as 1pt, so the rectangle still gets a margin
                    // around the tablix.
                    if (Math.Abs(borderWidth.ToPoints()) < double.Epsilon) borderWidth = new ReportSize(1, SizeTypes.Point);

                    ReportSize topBorderWidth = borderWidth, leftBorderWidth = borderWidth, rightBorderWidth = borderWidth, bottomBorderWidth = borderWidth;

                    // Borders set for a single side override the general width for that side only.
                    if (Tablix.Style.TopBorder != null) topBorderWidth = Tablix.Style.TopBorder.Width.Value;
                    if (Tablix.Style.LeftBorder != null) leftBorderWidth = Tablix.Style.LeftBorder.Width.Value;
                    if (Tablix.Style.RightBorder != null) rightBorderWidth = Tablix.Style.RightBorder.Width.Value;
                    if (Tablix.Style.BottomBorder != null) bottomBorderWidth = Tablix.Style.BottomBorder.Width.Value;

                    reportElement.Top = Tablix.Top - topBorderWidth;

                    // If the margin would push the rectangle above the top edge, it is pinned at 0
                    // and the top and bottom margins are dropped. For example, a tablix top of
                    // 0.5pt with a 1pt border gives -0.5pt, so the height becomes just the tablix
                    // height.
                    if (reportElement.Top.ToPoints() < 0)
                    {
                        topBorderWidth = new ReportSize(0, topBorderWidth.Type);
                        bottomBorderWidth = new ReportSize(0, bottomBorderWidth.Type);

                        reportElement.Top = new ReportSize(0, reportElement.Top.Type);
                    }

                    reportElement.Left = Tablix.Left - leftBorderWidth;

                    // Same clamping horizontally: left and right margins are dropped together so
                    // the width stays the tablix width.
                    if (reportElement.Left.ToPoints() < 0)
                    {
                        reportElement.Left = new ReportSize(0, reportElement.Left.Type);

                        leftBorderWidth = new ReportSize(0, leftBorderWidth.Type);
                        rightBorderWidth = new ReportSize(0, rightBorderWidth.Type);
                    }

                    reportElement.Width = Tablix.Width + leftBorderWidth + rightBorderWidth;

                    if (reportElement.Width.ToPoints() < 0) 
                        reportElement.Width = new ReportSize(0, reportElement.Height.Type);

                    reportElement.Height = Tablix.Height + topBorderWidth + bottomBorderWidth;

                    if (reportElement.Height.ToPoints() < 0) 
                        reportElement.Height = new ReportSize(0, reportElement.Height.Type);

                    // The rectangle takes a copy of the tablix style, including the white
                    // background set in the constructor, but its general border is switched off.
                    reportElement.Style = (Style)Tablix.Style.DeepClone();

                    if (reportElement.Style.Border != null) reportElement.Style.Border.Style = BorderStyles.None;

                    var tablix = (Tablix) Tablix.DeepClone();

                    // The copy is placed relative to the rectangle, offset by the kept top and
                    // left margins.
                    tablix.Top = topBorderWidth;
                    tablix.Left = leftBorderWidth;

                    reportElement.ReportItems.Add(tablix);

                    return reportElement;
                }

                return Tablix;
            }
        }

        /// <summary>
        /// Rows of data that fit under the header in the fixed textbox height; set to -1 when the
        /// textbox can grow.
        /// </summary>
        public readonly int MaxRows;

        private readonly TextBox _parentTextbox;
        /// <summary>
        /// Must be assigned before AdjustSize; its columns are read by index and must line up with
        /// the tablix columns built in the constructor.
        /// </summary>
        public DataTable CurrentDataTable;

        public DynamicTablix(string tablixName, TextBox textbox, DataTable dataTable)
        {
            _parentTextbox = textbox;

            double size = 1;
            // Largest font size in points across all text runs; the appended 0 keeps Max from
            // throwing when there are no runs.
            double maxFontSizePoints = textbox.Paragraphs.SelectMany(paragraph => paragraph.TextRuns, (paragraph, textRun) => textRun.Style.FontSize.Value.ToPoints()).Concat(new[]{0d}).Max();
            size += maxFontSizePoints;
            size += textbox.Style.PaddingBottom.Value.ToPoints();
            size += textbox.Style.PaddingTop.Value.ToPoints();

            if (textbox.Style.Border != null && textbox.Style.Border.Style != BorderStyles.None)
                size += textbox.Style.Border.Width.Value.ToPoints() * 2;

            // Height in points, including 1pt of slack. Example: 10pt font, 2pt padding top and
            // bottom, no border gives 15pt, stored as centimetres.
            ReportSize rowHeight = new ReportSize(new ReportSize(size, SizeTypes.Point).ToCentimeters(), SizeTypes.Cm);

            // One row is reserved for the header. Example: a 100pt textbox with a 15pt row gives 6
            // - 1 = 5.
            MaxRows = (int)(textbox.Height.ToPoints() / size) - 1;

            if (textbox.CanGrow)
                MaxRows = -1;

            ReportSize top = textbox.Top, left = textbox.Left, width = textbox.Width, height = textbox.Height;

            Tablix = new Tablix
            {
                Name = tablixName,
                Top = top,
                Left = left,
                Width = width,
                Height = height,
                Style = (Style)textbox.Style.DeepClone(),
                RepeatColumnHeaders = true,
                RepeatRowHeaders = true,
                FixedColumnHeaders = true,
                FixedRowHeaders = true,
                DataSetName = "DataSet_" + tablixName
            };

            var tablix = Tablix;

            tablix.Style.BackgroundColor = new ReportColor(Color.White);

            // The first row hierarchy member is the static header row, repeated on new pages and
            // kept with what follows. The second member carries the details group, which yields
            // one data row per data set row.
            var headersRow = new TablixRow { Height = rowHeight };

            tablix.TablixBody.TablixRows.Add(headersRow);
            tablix.TablixRowHierarchy.TablixMembers.Add(new TablixMember());

            var dataRow = new TablixRow { Height = rowHeight};

            tablix.TablixBody.TablixRows.Add(dataRow);

            tablix.TablixRowHierarchy.TablixMembers[0].RepeatOnNewPage = true;
            tablix.TablixRowHierarchy.TablixMembers[0].KeepWithGroup = KeepWithGroupTypes.After;

            var detailsGroup = new Group { Name = "Details_" + tablix.Name };

            tablix.TablixRowHierarchy.TablixMembers.Add(new TablixMember());
            tablix.TablixRowHierarchy.TablixMembers[1].Group = detailsGroup;

            // The counter is shared by header and data textboxes so names stay unique. The first
            // column gets Textbox1 and Textbox2, the second Textbox3 and Textbox4.
            var i = 1;

            foreach (DataColumn column in dataTable.Columns)
            {
                // Initial widths are equal shares, for example 10 cm over 4 columns gives 2.5 cm
                // each. AdjustSize may replace them later.
                var tablixColumn = new TablixColumn { Width = new ReportSize(width.Value/dataTable.Columns.Count, width.Type) };

                tablix.TablixBody.TablixColumns.Add(tablixColumn);
                tablix.TablixColumnHierarchy.TablixMembers.Add(new TablixMember());

                var headersTablixCell = new TablixCell();
                var headersCellContents = new CellContents();

                headersTablixCell.CellContents = headersCellContents;

                var headerTextbox = new TextBox {Name = tablixName + "_Textbox" + i};

                // The header shows the caption, or the column name when Caption.IsNullOrEmpty()
                // holds.
                headerTextbox.Paragraphs[0].TextRuns[0].Value = column.Caption.IsNullOrEmpty()
                    ? column.ColumnName
                    : column.Caption;

                headerTextbox.Style = (Style)textbox.Style.DeepClone();

                headersCellContents.ReportItem = headerTextbox;

                headersRow.TablixCells.Add(headersTablixCell);

                i++;

                var tablixCell = new TablixCell();
                var cellContents = new CellContents();

                tablixCell.CellContents = cellContents;

                var dataTextbox = new TextBox {Name = tablixName + "_Textbox" + i};

                // DateTime fields are wrapped in Format with the pattern from Tools.GetDateFormat;
                // other fields show their raw value. The column name goes into the expression
                // verbatim.
                dataTextbox.Paragraphs[0].TextRuns[0].Value = column.DataType == typeof (DateTime)
                    ? $"=Format(Fields!{column.ColumnName}.Value, \"{Tools.GetDateFormat(column)}\")"
                    : $"=Fields!{column.ColumnName}.Value";

                dataTextbox.Style = (Style)textbox.Style.DeepClone();
                dataTextbox.Style.BackgroundColor = new ReportColor(Color.White);

                cellContents.ReportItem = dataTextbox;

                dataRow.TablixCells.Add(tablixCell);

                i++;
            }

            Tablix = tablix;
        }

        private static bool IsNumeric(DataColumn column)
        {
            if (column == null)
                return false;

            // Covers the built-in integer, floating-point and decimal types; null yields false.
            return new[]{typeof(byte), typeof(decimal), typeof(double), typeof(short), typeof(int), typeof(long), typeof(sbyte), typeof(float), typeof(ushort), typeof(uint), typeof(ulong)}.Contains(column.DataType);
        }

        public void AdjustSize()
        {
            try
            {
                // Font taken from the tablix style so measurements match the rendered text.
                var font = new Font(Tablix.Style.FontFamily.Value, (float)Tablix.Style.FontSize.Value.ToPoints());

                double width = 0;
                int columnCount = 0;

                for (var i = 0; i < CurrentDataTable.Columns.Count; i++)
                {
                    DataColumn column = CurrentDataTable.Columns[i];

                    if (IsNumeric(column) || column.DataType == typeof (DateTime))
                    {
                        // MeasureText gives pixels; the factor 0.75 (72/96) turns them into
                        // points. The header name sets the starting width, so a column never ends
                        // up narrower than its name.
                        double maxSize = TextRenderer.MeasureText(column.ColumnName, font).Width*0.75;

                        foreach (DataRow value in CurrentDataTable.Rows)
                        {
                            var size = TextRenderer.MeasureText(value[column].ToString(), font).Width * 0.75;

                            if (size > maxSize) maxSize = size;
                        }

                        Tablix.TablixBody.TablixColumns[i].Width = new ReportSize(new ReportSize(maxSize, SizeTypes.Point).ToCentimeters(), SizeTypes.Cm);

                        width += maxSize;
                    }
                    else
                    {
                        // Text columns are zeroed here and counted; they receive their share only
                        // in the next step.
                        Tablix.TablixBody.TablixColumns[i].Width = new ReportSize(0, SizeTypes.Cm);
                        columnCount++;
                    }
                }

                // Leftover width in points. Example: a 400pt tablix with 150pt of measured columns
                // leaves 250pt, which two text columns split at 125pt each. If the leftover is
                // exactly zero, text columns keep the zero width set above.
                var difference = Tablix.Width.ToPoints() - width;

                if (difference > 0)
                {
                    for (var i = 0; i < CurrentDataTable.Columns.Count; i++)
                    {
                        DataColumn column = CurrentDataTable.Columns[i];

                        if (!IsNumeric(column) && column.DataType != typeof (DateTime))
                            Tablix.TablixBody.TablixColumns[i].Width = new ReportSize(new ReportSize(difference / columnCount, SizeTypes.Point).ToCentimeters(), SizeTypes.Cm);   
                    }
                }
                else if (difference < 0)
                {
                    // If the measured columns overflow the tablix, every column falls back to an
                    // equal share of the tablix width.
                    foreach (var column in Tablix.TablixBody.TablixColumns)
                        column.Width = new ReportSize(Tablix.Width.Value/Tablix.TablixBody.TablixColumns.Count, Tablix.Width.Type);
                }
            }
            catch (Exception ex)
            {
                // The exception is shown and not rethrown, so any widths already assigned before
                // the failure stay in place.
                ErrorHandler.Show(ex);
            }
        }
    }
}
