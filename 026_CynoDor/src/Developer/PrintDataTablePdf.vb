' Renders a DataTable into a PDF as a four-column caption/value grid, one block per row, and then
' opens the file. A top-level printer, built from the table alone, picks a free file name in the
' temp folder. It opens the document with a footer page event and owns the file stream. Nested
' printers get the parent's PdfPTable and level, and only add cells to it. For each row Print
' raises GetSubDataSet, and each returned table is printed by a nested printer whose event is
' forwarded upward, so one subscriber on the top printer serves every depth.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports CynoDor.Data
Imports System.IO
Imports CynoDor.Developer

Namespace Developer
    Public Class PrintDataTablePdf
        ''' <summary>
        ''' Column name and caption, captured once so that the layout loop in Print can index
        ''' columns by position.
        ''' </summary>
        Private Structure ColumInfo
            Public Name As String
            Public Caption As String
        End Structure
        ''' <summary>
        ''' The handler fills ds with the sub-tables to print beneath the given row. rowId is the
        ''' row's position within the table being printed.
        ''' </summary>
        Public Delegate Sub GetSubDataSetEventHandler(sourceSelName As String, row As DataRow, ByRef ds As List(Of KarteiBL.PrintInfo), rowId As Integer, ByRef hideTables As List(Of String))

        Public Event GetSubDataSet As GetSubDataSetEventHandler

        Dim _PrintDataTable As DataTable
        Private _PdfDoc As Document
        Private _PdfPath As String
        Private _pdfStream As FileStream
        Private _Level As Integer
        Private _columns As List(Of ColumInfo)
        Private _documentName As String = ""
        ''' <summary>
        ''' Nested printer: it writes into the parent's table and creates no document or stream, so
        ''' the level-1 branch of Print never runs here.
        ''' </summary>
        Public Sub New(datatable As DataTable, spdfTable As PdfPTable, level As Integer)
            _table = spdfTable
            PrintDataTable = datatable
            _Level = level + 1
        End Sub
        Public Sub New(datatable As DataTable)
            ' A4 with no side margins and a 25pt top and bottom margin. The footer is drawn
            ' separately by KarteiPrintPageEvents.
            PdfDoc = New Document(PageSize.A4, 0, 0, 25, 25)
            Dim i As Integer = 1
            PdfPath = Path.Combine(Path.GetTempPath(), "Print.pdf")


            ' Each pass advances i in either branch, so the loop ends on the first name in
            ' Print1.pdf, Print2.pdf, … that does not exist. If Print.pdf is absent, it is used
            ' directly.
            If File.Exists(PdfPath) Then
                Do While File.Exists(PdfPath)
                    Dim canauseNewPath As Boolean
                    Try
                        ' FileShare.None fails while another process still holds the file, for
                        ' example an earlier print open in a viewer.
                        Using stream = New FileStream(_PdfPath, FileMode.Open, FileAccess.ReadWrite, FileShare.None) 'Try opening Pdf
                            canauseNewPath = False
                            PdfPath = Path.Combine(Path.GetTempPath(), "Print.pdf") 'If could open try next path
                        End Using
                    Catch
                        canauseNewPath = True
                        PdfPath = Path.Combine(Path.GetTempPath(), "Print" & i & ".pdf")
                        i += 1
                    End Try
                    If Not canauseNewPath Then
                        If File.Exists(PdfPath) Then
                            PdfPath = Path.Combine(Path.GetTempPath(), "Print" & i & ".pdf")

                            i += 1
                        End If
                    End If
                Loop
            End If

            ' The stream stays open until the document is closed in Print; the Catch in Print
            ' closes it on failure.
            _pdfStream = New FileStream(PdfPath, FileMode.Create)
            Dim Writer = PdfWriter.GetInstance(PdfDoc, _pdfStream)
            ' Every finished page receives the date and page-number footer.
            Writer.PageEvent = New KarteiPrintPageEvents
            PdfDoc.Open()
            PrintDataTable = datatable
            _Level = 1
        End Sub
        Private Property PrintDataTable As DataTable
            Set(value As DataTable)
                _PrintDataTable = value
            End Set
            Get
                Return _PrintDataTable
            End Get
        End Property
        Private Property PdfDoc As Document
            Set(value As Document)
                _PdfDoc = value
            End Set
            Get
                Return _PdfDoc
            End Get
        End Property
        Private Property PdfPath As String
            Set(value As String)
                _PdfPath = value
            End Set
            Get
                Return _PdfPath
            End Get
        End Property
        Private ReadOnly Property Level As Integer
            Get
                Return _Level
            End Get
        End Property

        ''' <summary>
        ''' Liste aller Spalten des PrintTables
        ''' </summary>
        ''' <returns></returns>
        Private ReadOnly Property Columns() As List(Of ColumInfo)
            Get
                ' Built once from the table's columns and then reused for every row.
                If _columns Is Nothing Then
                    _columns = New List(Of ColumInfo)
                    For Each column As DataColumn In PrintDataTable.Columns
                        _columns.Add(New ColumInfo With {.Name = column.ColumnName, .Caption = column.Caption})
                    Next
                End If
                Return _columns
            End Get
        End Property
        ''' <summary>
        ''' Name des Tables in Lesbarer Form
        ''' </summary>
        ''' <returns></returns>
        Private ReadOnly Property TableName() As String
            Get
                ' Cached, but recomputed whenever the result is empty. Example:
                ' "Kunde_Adresse_Wahl" becomes "Kunde Adresse".
                If _documentName = "" Then
                    _documentName = PrintDataTable.TableName.Replace("_Wahl", "").Replace("_", " ")
                End If
                Return _documentName
            End Get
        End Property
        Dim _table As PdfPTable
        Private ReadOnly Property Table As PdfPTable
            Get
                If _table Is Nothing Then
                    ' Four columns: caption, value, caption, value. A nested printer never reaches
                    ' this, because its constructor supplies the parent's table.
                    _table = New PdfPTable(4)
                End If
                Return _table
            End Get
        End Property
        Dim _emptyRowCell As PdfPCell
        Public ReadOnly Property EmptyRowCell As PdfPCell
            Get
                If _emptyRowCell Is Nothing Then
                    ' A borderless spacer that spans the full row and separates one record from
                    ' the next sub-table or record.
                    _emptyRowCell = New PdfPCell With {.Colspan = 4, .FixedHeight = 10}
                    _emptyRowCell.Border = 0
                End If
                Return _emptyRowCell
            End Get
        End Property
        ''' <summary>
        ''' Loops throught every Row
        ''' Adds the table name as header in the style of the level
        ''' Calls GetSubDataSet for every row and prints the returned sub tables
        ''' </summary>
        Public Sub Print()
          Try
            Dim sourceSelName As String = "" 'the calling sourcelayer
            Dim hideTables As New List(Of String)
            Dim rowIndex As Integer
            For Each Row As DataRow In PrintDataTable.Rows
                ' The header is repeated for every row. It is larger at level 1 (10pt) than at
                ' deeper levels (8pt).
                If Level = 1 Then
                    Table.AddCell(GetSHader1Cell(TableName))
                Else
                    Table.AddCell(GetSHader2Cell(TableName))
                End If

                Dim colCount As Integer = Columns.Count
                ' The first j columns fill the left pair and the rest fill the right pair.
                ' Example: 5 columns gives Ceiling(2.5) = 3, so the lines are (0,3), (1,4), (2,
                ' blank).
                Dim j As Integer = Math.Ceiling(colCount / 2)
                For i As Integer = 0 To j - 1
                    AddValue(Columns(i), Row)
                    Dim next_i As Integer = j + i
                    If next_i < colCount Then
                        AddValue(Columns(next_i), Row)
                    Else
                        ' Two blank cells keep the four-column grid aligned when the right half
                        ' runs out.
                        Table.AddCell(GetStandartCell(""))
                        Table.AddCell(GetStandartCell(""))

                    End If
                Next
                Table.AddCell(EmptyRowCell)
                Dim lstDatatablelst As New List(Of KarteiBL.PrintInfo)
                ' sourceSelName is always empty here. The handler appends to lstDatatablelst,
                ' which starts empty for each row.
                RaiseEvent GetSubDataSet(sourceSelName, Row, lstDatatablelst, rowIndex, hideTables)
                For Each printInfo In lstDatatablelst
                    ' The child shares Table, so its cells appear directly under this row's block,
                    ' one level deeper.
                    Dim printer = New PrintDataTablePdf(printInfo.DataTbl, Table, Level)
                    ' Forwarding lets grandchildren reach the subscriber attached to the top-level
                    ' printer.
                    AddHandler printer.GetSubDataSet, AddressOf RaiseGetSubDataSet 'Create a handler for new levels
                    printer.Print()
                Next
                rowIndex += 1
            Next
            ' Nested printers stop here, so the table is added once, after every level has written
            ' into it.
            If Level = 1 Then 'The Document is Writed in levl1
                PdfDoc.Add(Table)
                PdfDoc.Close()
                ' Opens the finished file with the application associated with PDF files.
                System.Diagnostics.Process.Start(PdfPath)
            End If
          Catch
            ' Only the top level owns the output stream; it is released before the error is passed on.
            If _pdfStream IsNot Nothing Then _pdfStream.Close()
            Throw
          End Try
        End Sub
        ''' <summary>
        ''' Falls back to the column name when the caption is empty. The value cell text comes from
        ''' DataTools.GetTrimmedRecValueS for that column.
        ''' </summary>
        Private Sub AddValue(colinfo As ColumInfo, row As DataRow)
            Dim colCapt As String
            If String.IsNullOrEmpty(colinfo.Caption) Then
                colCapt = colinfo.Name
            Else
                colCapt = colinfo.Caption
            End If
            Table.AddCell(GetStandartCell(colCapt & ": "))
            Table.AddCell(GetStandartCell(DataTools.GetTrimmedRecValueS(row, colinfo.Name)))
        End Sub
        ''' <summary>
        ''' forwards the events of sub printers to the handlers of this printer
        ''' </summary>
        ''' <param name="sourceSelName"></param>
        ''' <param name="row"></param>
        ''' <param name="ds"></param>
        ''' <param name="rowIndex"></param>
        ''' <param name="hideTables"></param>
        Private Sub RaiseGetSubDataSet(sourceSelName As String, Row As DataRow, ByRef ds As List(Of KarteiBL.PrintInfo), rowIndex As Integer, ByRef hideTables As List(Of String))
            ' Passes ds and hideTables by reference, so the list the top handler fills is the one
            ' the child iterates.
            RaiseEvent GetSubDataSet(sourceSelName, Row, ds, rowIndex, hideTables)
        End Sub
        Private Function GetStandartCell(ByVal value As String) As PdfPCell
            ' Plain 8pt Arial without borders, used for captions, values and blank filler cells.
            Dim txtFont As Font = FontFactory.GetFont("Arial", 8)
            Dim cell As New PdfPCell(New Phrase(value, txtFont))
            cell.Border = 0
            Return cell
        End Function
        Private Function GetSHader1Cell(ByVal value As String) As PdfPCell
            Return HeaderCell(value, 10)
        End Function
        Private Function GetSHader2Cell(ByVal value As String) As PdfPCell
            Return HeaderCell(value, 8)
        End Function
        Private Function HeaderCell(ByVal value As String, fontsize As Integer) As PdfPCell
            ' A bold, gray, full-width header. The font size sets the level style.
            Dim txtFont As Font = FontFactory.GetFont("Arial", fontsize, Font.BOLD)
            Dim cell As New PdfPCell(New Phrase(value, txtFont))
            cell.Border = 0
            cell.Colspan = 4
            cell.BackgroundColor = Color.LIGHT_GRAY
            ' Returns a copy built with the PdfPCell copy constructor rather than the configured
            ' instance itself.
            Return New PdfPCell(cell)
        End Function


    End Class


    Public Class KarteiPrintPageEvents
        Inherits PdfPageEventHelper

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Draws a footer after each page's content, at an absolute position that ignores the
        ''' document margins.
        ''' </summary>
        Public Overrides Sub OnEndPage(writer As PdfWriter, document As Document)
            MyBase.OnEndPage(writer, document)
            Dim rect = document.PageSize
            ' Short German date format, so day, month, year.
            Dim CurrentDate = DateTime.Now.ToString("d", New Globalization.CultureInfo("de-DE"))
            Dim phrFooterL As New Paragraph(CurrentDate, FontFactory.GetFont("Arial", 8))
            Dim phrFooterR As New Paragraph("Seite " & writer.PageNumber, FontFactory.GetFont("Arial", 8))

            Dim tblFooter As New PdfPTable(2)
            ' Page width less 50pt on each side. On A4 (595pt wide) that is 545 − 50 = 495pt.
            tblFooter.TotalWidth = document.PageSize.GetRight(50) - rect.GetLeft(50)
            Dim cellFooterL As New PdfPCell(phrFooterL)
            ' A border value of 1 is iTextSharp's top border, giving a rule above the footer text.
            cellFooterL.Border = 1
            Dim cellFooterR As New PdfPCell(phrFooterR)
            cellFooterR.Border = 1
            cellFooterR.HorizontalAlignment = Element.ALIGN_RIGHT
            tblFooter.AddCell(cellFooterL)
            tblFooter.AddCell(cellFooterR)

            ' Rows 0 to -1 write all rows. The table's top edge sits 20pt above the page bottom,
            ' starting 50pt from the left.
            tblFooter.WriteSelectedRows(0, -1, rect.GetLeft(50), rect.GetBottom(20), writer.DirectContent)

        End Sub
    End Class
End Namespace
