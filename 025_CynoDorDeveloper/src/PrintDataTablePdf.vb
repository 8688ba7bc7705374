' Renders a DataTable as a PDF record listing and opens it. For each row it adds a grey title
' band, the column values as label/value pairs in a four-column PdfPTable, and a spacer. The
' GetSubDataSet event then lets the handler return child tables. Each child is printed recursively
' into the same PdfPTable at one level deeper, with its events forwarded up to the top-level
' handler. Only the instance built with the one-argument constructor owns the Document and file
' stream, and only it adds the table, closes the document and starts the viewer.
Imports CynoDor.Shared.ExceptionHandling
Imports CynoDor.Contracts

Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports CynoDor.Contracts.Developer
Imports System.Globalization
Imports System.IO

Public Class PrintDataTablePdf

#Region "Private"

#Region "Properties"
    Private Property PrintDataTable As DataTable
    Private Property PdfDoc As Document
    Private Property PdfPath As String
    ''' <summary>
    ''' 1 for the top instance, parent level + 1 for nested ones. Level 1 gets 10 pt titles, deeper
    ''' levels 8 pt.
    ''' </summary>
    Private ReadOnly Property Level() As Integer

#End Region

#Region "Variables"
    Private Structure ColumInfo
        Dim Name As String
        Dim Caption As String
    End Structure
    Private _columns As List(Of ColumInfo)
    Private _documentName As String = ""
    Private _table As PdfPTable
    Private _emptyRowCell As PdfPCell
    Private _pdfStream As FileStream
#End Region

#End Region

#Region "Create Table"
    ''' <summary>
    ''' Built once, in the column order of PrintDataTable. Caption is kept so AddValue can fall back
    ''' to the column name.
    ''' </summary>
    Private ReadOnly Property Columns() As List(Of ColumInfo)
        Get
            If _columns Is Nothing Then
                _columns = New List(Of ColumInfo)
                Dim col As DataColumn
                Dim ColInfo As ColumInfo
                For Each col In PrintDataTable.Columns
                    ColInfo.Name = col.ColumnName
                    ColInfo.Caption = col.Caption
                    _columns.Add(ColInfo)
                Next
            End If

            Return _columns
        End Get
    End Property

    Private ReadOnly Property TableName As String
        Get
            If _documentName = "" Then
                ' Example: "Objekt_Daten_Wahl" becomes "Objekt Daten". An empty result is
                ' recomputed on every access.
                _documentName = PrintDataTable.TableName.Replace("_Wahl", "").Replace("_", " ")
            End If
            Return _documentName
        End Get
    End Property

    Private ReadOnly Property Table As PdfPTable
        Get
            ' Four columns hold two label/value pairs side by side. Every cell and colspan in this
            ' class assumes that width.
            If _table Is Nothing Then _table = New PdfPTable(4)
            Return _table
        End Get
    End Property


    Public ReadOnly Property EmptyRowCell As PdfPCell
        Get
            If _emptyRowCell Is Nothing Then
                ' Borderless 10-point-high spacer over all four columns, reused after every row.
                _emptyRowCell = New PdfPCell With {.Colspan = 4, .FixedHeight = 10}
                _emptyRowCell.Border = 0
            End If
            Return _emptyRowCell
        End Get
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' The handler adds child tables to ds and may change hideTables; both are ByRef so additions
    ''' reach the caller.
    ''' </summary>
    Public Event GetSubDataSet(ByVal sourceSelName As String, ByVal row As DataRow, ByRef ds As List(Of KarteiBL.PrintInfo), ByVal rowId As Integer, ByRef hideTables As List(Of String))
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Nested instance: writes into the parent's table and has no document or stream of its own.
    ''' </summary>
    Public Sub New(ByVal datatable As DataTable, ByVal spdfTable As PdfPTable, ByVal level As Integer)
        _table = spdfTable
        Me.PrintDataTable = datatable
        _Level = level + 1

    End Sub

    Public Sub New(ByVal datatable As DataTable)
        ' A4 with no side margins and 25-point top and bottom margins.
        PdfDoc = New Document(PageSize.A4, 0.0F, 0.0F, 25.0F, 25.0F)

        Dim i As Integer = 1
        PdfPath = System.IO.Path.Combine(Globals.Info.TempPath, "Print.pdf")

        Dim fileCanCreated As Boolean
        ' If Print.pdf exists, the loop moves on to Print1.pdf, Print2.pdf and so on until a name
        ' is free, whether or not the existing file is locked. Example: with Print.pdf and
        ' Print1.pdf present it ends at Print2.pdf.
        If System.IO.File.Exists(PdfPath) Then
            Do While File.Exists(PdfPath)
                Try
                    Using fs As FileStream = New FileStream(PdfPath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                        fileCanCreated = False
                        PdfPath = System.IO.Path.Combine(Globals.Info.TempPath, "Print.pdf")
                    End Using
                Catch
                    fileCanCreated = True
                    PdfPath = System.IO.Path.Combine(Globals.Info.TempPath, "Print" & i & ".pdf")
                    i += 1
                End Try

                If fileCanCreated = False AndAlso File.Exists(PdfPath) Then
                    PdfPath = System.IO.Path.Combine(Globals.Info.TempPath, "Print" & i & ".pdf")
                    i += 1
                End If
            Loop
        End If

        ' Stays open until PdfDoc.Close, or is closed by the Catch in Print.
        _pdfStream = New FileStream(PdfPath, FileMode.Create)
        Dim writer As PdfWriter = PdfWriter.GetInstance(PdfDoc, _pdfStream)
        ' Adds the date and page footer to every page.
        writer.PageEvent = New KarteiPrintPageEvents
        PdfDoc.Open()
        Me.PrintDataTable = datatable
        _Level = 1
    End Sub
#End Region

#Region "Public Methods"
    Public Sub Print()
      Try
        Dim filter As String = ""
        Dim hideTables As List(Of String) = New List(Of String)
        Dim i As Integer
        For Each row As DataRow In PrintDataTable.Rows
            If Level = 1 Then
                Table.AddCell(GetSHader1Cell(TableName))
            Else
                Table.AddCell(GetSHader2Cell(TableName))
            End If

            'Sicher stellen das die Werte immer Paarweise geschrieben werden
            Dim countCol As Integer = Columns.Count
            ' Example: 5 columns give colHalf 3. The lines pair columns 0/3 and 1/4, and column 2
            ' is paired with two empty cells.
            Dim colHalf As Integer = CInt(Math.Ceiling(countCol / 2))

            For j As Integer = 0 To colHalf - 1
                AddValue(Columns(j), row)
                Dim pos As Integer = colHalf + j
                If pos < countCol Then
                    AddValue(Columns(pos), row)
                Else
                    ' Two blank cells keep the line at four cells, so later cells do not shift.
                    Table.AddCell(GetStandartCell(""))
                    Table.AddCell(GetStandartCell(""))
                End If
            Next

            Table.AddCell(EmptyRowCell)
            Dim ds As List(Of KarteiBL.PrintInfo) = New List(Of KarteiBL.PrintInfo)

            ' filter stays empty here; i passes the row's position, starting at 0.
            RaiseEvent GetSubDataSet(filter, row, ds, i, hideTables)
            For Each item As KarteiBL.PrintInfo In ds
                Dim c As PrintDataTablePdf = New PrintDataTablePdf(item.DataTbl, Table, Level)
                ' Forwarding lets one handler on the top instance serve every nesting depth.
                AddHandler c.GetSubDataSet, AddressOf RaiseGetSubDataSet
                c.Print()
            Next

            i += 1
        Next

        ' Nested instances only add cells; the top instance writes the whole table once, after all
        ' rows and children.
        If Level = 1 Then
            PdfDoc.Add(Table)
            PdfDoc.Close()
            ' Opens the file with the application registered for PDF.
            System.Diagnostics.Process.Start(PdfPath)
        End If
      Catch
        ' Only the top level owns the output stream; it is released before the error is passed on.
        If _pdfStream IsNot Nothing Then _pdfStream.Close()
        Throw
      End Try
    End Sub

    ''' <summary>
    ''' Uses the caption as label, or the column name when the caption is empty, and looks the value
    ''' up by column name.
    ''' </summary>
    Private Sub AddValue(ByVal colinfo As ColumInfo, ByVal row As DataRow)
        Dim name As String
        If String.IsNullOrEmpty(colinfo.Caption) Then
            name = colinfo.Name
        Else
            name = colinfo.Caption
        End If
        Table.AddCell(GetStandartCell(name & ": "))
        Table.AddCell(GetStandartCell(Data.DataTools.GetTrimmedRecValueS(row, colinfo.Name)))
    End Sub

    Private Sub RaiseGetSubDataSet(ByVal sourceSelName As String, ByVal row As DataRow, ByRef ds As List(Of KarteiBL.PrintInfo), ByVal rowIndex As Integer, ByRef hideTables As List(Of String))
        RaiseEvent GetSubDataSet(sourceSelName, row, ds, rowIndex, hideTables)
    End Sub

    ''' <summary>
    ''' Plain 8 pt Arial cell without border, used for labels, values and fillers.
    ''' </summary>
    Private Function GetStandartCell(ByVal value As String) As PdfPCell
        Dim headFont As Font = iTextSharp.text.FontFactory.GetFont("Arial", 8)

        Dim pdfCell As PdfPCell = New PdfPCell(New Phrase(value, headFont))
        pdfCell.Border = 0
        Return pdfCell
    End Function

    Private Function GetSHader1Cell(ByVal value As String) As PdfPCell
        Return HeaderCell(value, 10)
    End Function

    Private Function GetSHader2Cell(ByVal value As String) As PdfPCell
        Return HeaderCell(value, 8)
    End Function

    Private Function HeaderCell(ByVal value As String, fontsize As Integer) As PdfPCell
        Dim headFont As Font = iTextSharp.text.FontFactory.GetFont("Arial", fontsize, Font.BOLD)
        Dim pdfCell As PdfPCell = New PdfPCell(New Phrase(value, headFont))
        pdfCell.Border = 0
        pdfCell.Colspan = 4
        pdfCell.BackgroundColor = iTextSharp.text.BaseColor.LightGray
        ' Returns a copy of the configured cell built by the PdfPCell copy constructor.
        Return New PdfPCell(pdfCell)
    End Function
#End Region
End Class
#Region "PageEvents"
''' <summary>
''' Draws a footer on each page: the date in German short form on the left and "Seite N" on the
''' right. Border = 1 is iText's top border, so a line runs above both cells. The table spans from
''' 50 points inside the left edge to 50 inside the right (on A4, 595 − 50 − 50 = 495 points), and
''' its top edge sits 20 points above the page bottom.
''' </summary>
Public Class KarteiPrintPageEvents
    Inherits PdfPageEventHelper
    Public Overrides Sub OnEndPage(ByVal writer As PdfWriter, ByVal document As Document)
        MyBase.OnEndPage(writer, document)
        Dim doc = document.PageSize
        Dim datum = DateTime.Now.ToString("d", New CultureInfo("de-DE"))
        Dim cell01 = New Paragraph(datum, FontFactory.GetFont("Arial", 8))
        Dim cell02 = New Paragraph("Seite " & CStr(writer.PageNumber), FontFactory.GetFont("Arial", 8))

        ' define the table
        Dim datumTable = New PdfPTable(2) With {.TotalWidth = document.PageSize.GetRight(50) - doc.GetLeft(50)}
        Dim cellDatum As PdfPCell = New PdfPCell(cell01) With {.Border = 1}
        Dim cellPage As PdfPCell = New PdfPCell(cell02) With {.Border = 1, .HorizontalAlignment = Element.ALIGN_RIGHT}
        datumTable.AddCell(cellDatum)
        datumTable.AddCell(cellPage)

        datumTable.WriteSelectedRows(0, -1, doc.GetLeft(50), doc.GetBottom(20), writer.DirectContent)

    End Sub
End Class
#End Region
