' Collects one row per table of the given groups, holding its folder, group, table display name
' and storage path. It exports those rows as a landscape A4 PDF table and then opens the file with
' the system's default handler. The constructor fills TabledataList once through
' RefreshTablepathData, and the list's default view sorts by folder, group and table.
' TablepathdataCommand runs ExecutetablepathdataCommand, which picks a free temp file name with
' Tempfile, opens the document with CreatePdfDoc and fills a five-column table from the cell
' helpers.
Imports CynoDor.Project2.Command
Imports CynoDor.Project.ManagementData
Imports System.Data.Entity
Imports System.ComponentModel
Imports System.Windows.Data
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports Table = CynoDor.Project.ManagementData.Table

Namespace ViewModel
Public Class RelationPathWindowVM
    Inherits CynoDor.SharedUI.ViewModel.ViewModelBase

    Private _tabledatapathCommand As System.Windows.Input.ICommand

    Public Sub New(ByVal pGroups As List(Of Group))
        IsLoaded = False
        Groups = pGroups
        Call RefreshTablepathData()
        IsLoaded = True
    End Sub

    Public ReadOnly Property TablepathdataCommand As System.Windows.Input.ICommand
        Get
            ' Built once. Its can-execute check disables the command while TabledataList is empty.
            If _tabledatapathCommand.IsNull Then
                _tabledatapathCommand = New CynoDor.SharedUI.Commands.ViewModelCommand(Of RelationPathWindowVM)(Me, Function() CanExecutetablepathdata(), Sub() ExecutetablepathdataCommand())
            End If
            Return _tabledatapathCommand
        End Get
    End Property

    Private Property IsLoaded As Boolean

    Private _groups As List(Of Group)
    Public Property Groups As List(Of Group)
        Get
            Return _groups
        End Get
        Set(value As List(Of Group))
            _groups = value
            RaisePropertyChanged("Groups")
        End Set
    End Property


#Region "TABELLENPFADE Tabelle und rechtes Feld"


    Private _tabledataList As ObjectModel.ObservableCollection(Of Tablepathdata)
    Public ReadOnly Property TabledataList As ObjectModel.ObservableCollection(Of Tablepathdata)
        Get
            ' The collection and its sorted default view are created together on first access, so
            ' WPF bindings to TabledataList show rows ordered by folder, then group, then table
            ' name.
            If _tabledataList.IsNull Then
                _tabledataList = New ObjectModel.ObservableCollection(Of Tablepathdata)

                _tabledataListview = CollectionViewSource.GetDefaultView(_tabledataList)
                _tabledataListview.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupFoldername", ListSortDirection.Ascending))
                _tabledataListview.SortDescriptions.Add(New System.ComponentModel.SortDescription("Groupname", ListSortDirection.Ascending))
                _tabledataListview.SortDescriptions.Add(New System.ComponentModel.SortDescription("Tablename", ListSortDirection.Ascending))
            End If
            Return _tabledataList
        End Get
    End Property
    Private _tabledataListview As ListCollectionView
    Private Function CanExecutetablepathdata() As Boolean
        If TabledataList.Count = 0 OrElse TabledataList Is Nothing Then
            Return False
        End If
        Return True
    End Function

    Private Sub RefreshTablepathData()
        Using store = Globals.Info.ProjektManagementDataStore

            ' With no groups the existing rows stay as they are; otherwise the list is rebuilt
            ' from scratch.
            If Not Groups Is Nothing Then
                TabledataList.Clear()
                For Each g In Groups
                    ' Each group is fetched again from the store by GroupID so that its folder,
                    ' tables and paths can be loaded while the store is open. A group missing from
                    ' the store adds no rows.
                    Dim grp As Group = (From gr In store.Group Where gr.GroupID = g.GroupID Select gr).FirstOrDefault
                    Dim tables As New List(Of Table)
                    If Not grp Is Nothing Then
                        grp.GroupFolderReference.LazyLoad
                        grp.Table.LazyLoad
                        tables.AddRange(grp.Table.ToList)
                        For Each t In tables
                            Dim newData As New Tablepathdata
                            t.FilePathReference.LazyLoad
                            t.DatabasePathReference.LazyLoad
                            If Not grp.GroupFolder Is Nothing Then
                                newData.Groupfoldername = grp.GroupFolder.Name
                            End If
                            newData.Groupname = grp.Name
                            newData.Tablename = t.DisplayName
                            ' A file path takes precedence: NetworkPath X and FileName a.tab give
                            ' X\a.tab. Otherwise the database path's tooltip is used. With
                            ' neither, Path and Pathname stay unset.
                            If Not t.FilePath Is Nothing Then
                                newData.Path = t.FilePath.NetworkPath & "\" & t.FileName
                                newData.Pathname = t.FilePath.Name
                            ElseIf t.DatabasePath.IsNotNull Then
                                newData.Path = t.DatabasePath.ToolTip
                                newData.Pathname = t.DatabasePath.Name
                            End If
                            TabledataList.Add(newData)
                        Next
                    End If
                Next


            End If
        End Using
    End Sub

    Public Sub ExecutetablepathdataCommand()

        Dim filename = Tempfile("Relationspfade")
        Dim doc = CreatePdfDoc(filename)
        ' Must be set before EmptyRowCell is first read, because that cell caches its column span.
        TableColumnsCount = 5
        Dim pdfTable = New PdfPTable(TableColumnsCount) With {.WidthPercentage = 100}

        ' These are relative widths over 13 parts, so the path column gets 6/13 of the page width
        ' and each of the first two columns gets 1/13.
        Dim sizes = New List(Of Single)(New Single() {1, 1, 3, 2, 6})
        pdfTable.SetWidths(sizes.ToArray())

        ' This full-width empty row is a spacer above the header. The same cached cell instance is
        ' added again after the data.
        pdfTable.AddCell(EmptyRowCell)
        pdfTable.AddCell(GetSHader2Cell("Ordner"))
        pdfTable.AddCell(GetSHader2Cell("Gruppe"))
        pdfTable.AddCell(GetSHader2Cell("Relation"))
        pdfTable.AddCell(GetSHader2Cell("Pfadname"))
        pdfTable.AddCell(GetSHader2Cell("Pfad"))

        For Each d In TabledataList
            pdfTable.AddCell(GetStandartCell(d.Groupfoldername))
            pdfTable.AddCell(GetStandartCell(d.Groupname))
            pdfTable.AddCell(GetStandartCell(d.Tablename))
            pdfTable.AddCell(GetStandartCell(d.Pathname))
            pdfTable.AddCell(GetStandartCell(d.Path))
        Next


        pdfTable.AddCell(EmptyRowCell)

        doc.Add(pdfTable)
        doc.Close()

        ' The document is closed first so the file is complete on disk before it is opened.
        System.Diagnostics.Process.Start(filename)

    End Sub

    Private Function CreatePdfDoc(tempFileName As String) As Document
        Dim doc As New Document(PageSize.A4, 20, 20, 25, 25)
        ' Rotating A4 gives landscape pages. The constructor's margins stay 20 left and right and
        ' 25 top and bottom.
        doc.SetPageSize(PageSize.A4.Rotate())
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, New IO.FileStream(tempFileName, IO.FileMode.Create))
        writer.PageEvent = New Client.ViewModel.PrintPageEvents()
        doc.Open()
        Return doc
    End Function
    Private Property TableColumnsCount As Integer
    Private _emptyRowCell As PdfPCell
    Private ReadOnly Property EmptyRowCell As PdfPCell
        Get
            If _emptyRowCell Is Nothing Then
                ' Created once with the span that applies at first access; later changes to
                ' TableColumnsCount do not alter it.
                _emptyRowCell = New PdfPCell With {.Colspan = TableColumnsCount, .FixedHeight = 10}
                _emptyRowCell.Border = 0
            End If
            Return _emptyRowCell
        End Get
    End Property
    ''' <summary>
    ''' Returns a borderless 8-point Arial cell. The single-argument overload spans one column.
    ''' </summary>
    Private Function GetStandartCell(value As String, colspan As Integer) As PdfPCell
        Const FontSize = 8
        Dim font = FontFactory.GetFont("Arial", FontSize)
        Dim cell = New PdfPCell(New Phrase(value, font)) With {.Colspan = colspan}
        cell.Border = 0
        Return cell
    End Function
    Private Function GetStandartCell(value As String) As PdfPCell
        Return GetStandartCell(value, 1)
    End Function
    ''' <summary>
    ''' Same as a standard cell, but in bold.
    ''' </summary>
    Private Function GetSHader2Cell(value As String) As PdfPCell
        Const FontSize = 8
        Dim headerFont = FontFactory.GetFont("Arial", FontSize, Font.BOLD)
        Dim cell = New PdfPCell(New Phrase(value, headerFont))
        cell.Border = 0
        Return New PdfPCell(cell)
    End Function
    Public Function EmptyCell(colspan As Integer) As PdfPCell
        Dim cell = New PdfPCell With {.Colspan = colspan}
        cell.Border = 0
        Return cell
    End Function

    Private Function Tempfile(name As String) As String
        ' Candidate names are tried in the order name.pdf, name1.pdf, name2.pdf and so on inside
        ' the temp path.
        Dim nr As Integer = 0
        Dim nrstr As String
        Dim MyTempFile As String = ""
        Do
            If nr = 0 Then
                nrstr = ""
            Else
                nrstr = nr.ToString
            End If
            nr += 1
            Dim f = IO.Path.Combine(Globals.Info.TempPath, name & nrstr & ".pdf")

            ' An existing file is deleted and its name reused. If deletion fails, for example
            ' because the PDF is still open in a viewer, the loop moves on to the next number.
            If IO.File.Exists(f) Then
                Try
                    IO.File.Delete(f)
                    MyTempFile = f
                    Exit Do
                Catch ex As Exception

                End Try
            Else
                MyTempFile = f
                Exit Do
            End If
        Loop
        Return MyTempFile
    End Function


#End Region

End Class
End Namespace
