' Shows a table of document references (files, directories or hyperlinks) in a grid, with an icon
' column and hidden detail columns that feed per-row tooltips. The host supplies each row's path
' through the GetDocumentFile event, keyed by the row's position in the table's DefaultView. It
' supplies the dialog data for adding or editing through AddNewDocument and EditDocument.
' InitializeData must run before the grid is used: it stores the table, adds the helper columns,
' fills icons and file details, binds the grid and then lays out the columns with
' InitializeControl. After each add, edit or delete, the icons and details are refreshed and
' RowCountChanged reports the count of non-deleted rows.
Imports CynoDor.Contracts.Gis
Imports CynoDor.ImageHelper
Imports CynoDor.Win.Controls
Imports CynoDor.Win.Dialogs.DocumentDLG
Imports CynoDor.Shared.Tools
Imports CynoDor.Shared.Tools.InOut
Imports CynoDor.Developer.Win.Dialogs
Imports CynoDor.Data.DataTools
Imports CynoDor.Resources.Resources
Imports MessageBox = CynoDor.Win.Dialogs.MessageBox

Namespace Win.Controls
Public Class BaseDocumentGrid
    Inherits BaseGrid

#Region "Constants"
    ''' <summary>
    ''' Helper columns that InitializeData adds to the bound table when they are missing.
    ''' InitializeControl always hides them, and GridInitializeRow reads them to build the tooltip
    ''' text.
    ''' </summary>
    Private Const ColDirname As String = "tmpColDirName"
    Private Const ColFilename As String = "tmpColFileName"
    Private Const ColFilesize As String = "tmpColFileSize"
    Private Const ColFilecount As String = "tmpColFileCount"
    Private Const ColFilelastmodified As String = "tmpColFileLastModified"
#End Region

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' InitializeComponent wird aufgerufen
        ' Add any initialization after the InitializeComponent() call.
        Try
            ' Runs before any data is bound, so the band checks inside InitializeControl usually
            ' skip all layout work here; the real layout happens again at the end of
            ' InitializeData.
            Call InitializeControl(Nothing)

            ' Hooked here rather than in InitializeData so tooltips are built for every row the
            ' grid initializes, including rows bound later.
            AddHandler Grid.InitializeRow, AddressOf GridInitializeRow
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

#Region "Members"

    ''' <summary>
    ''' The table bound to the grid; helper columns are added to it in place, so the caller's table
    ''' gains these columns too.
    ''' </summary>
    Private _dataTable As DataTable
    ''' <summary>
    ''' Inserted into the delete confirmation text; falls back to the table name when InitializeData
    ''' receives an empty alias.
    ''' </summary>
    Private _dataTableAlias As String
    Private _dataGis As IGisData

#End Region

#Region "Events"

    ''' <summary>
    ''' The handler must set fileName ByRef for the given DefaultView position; SetIcons,
    ''' SetFileInfos and the icon-column click all depend on it.
    ''' </summary>
    Public Event GetDocumentFile(index As Integer, selTableName As String, ByRef fileName As String)
    Public Event GetDocumentPath(index As Integer, selTableName As String, ByRef pathName As String)

    ''' <summary>
    ''' Raised before the dialog opens; the handler may fill or replace docData and is expected to
    ''' add the new row, which must then be the last entry of the DefaultView.
    ''' </summary>
    Public Event AddNewDocument(ByRef docData As DocumentData, selectionTableName As String)
    Public Event EditDocument(ByRef docData As DocumentData, selectionTableName As String)

    Public Event RowCountChanged(count As Integer)
    Public Event LastDocumentDeleted()
#End Region

    Private _docProtectedCols As List(Of String)
    ''' <summary>
    ''' Built once on first access and handed to every DocumentDLG this control creates, holding the
    ''' id, icon and helper column names.
    ''' </summary>
    Private ReadOnly Property DocProtectedCols As List(Of String)
        Get
            If _docProtectedCols Is Nothing Then
                _docProtectedCols =
                    New List(Of String) _
                    From {SynchronisationsBaseBL.ColumAuftragsId, ColNameIcon, ColFilename, ColDirname, ColFilesize, ColFilecount, ColFilelastmodified}

            End If
            Return _docProtectedCols
        End Get
    End Property

    ''' <summary>
    ''' Lays out band 0. Column 0 and HiddenColName are hidden, and the icon column is pinned at 20
    ''' pixels in the first position. The remaining columns are then either hidden by a default rule
    ''' or ordered from visibleColsList. It is safe to call with no bands, which is the case during
    ''' construction.
    ''' </summary>
    Friend Overloads Sub InitializeControl(ByRef visibleColsList As List(Of Column))
        If Grid.DisplayLayout.Bands.Count > 0 Then
            If Grid.DisplayLayout.Bands(0).Columns.Count > 0 Then
                Grid.DisplayLayout.Bands(0).Columns(0).Hidden = True
                If HiddenColName IsNot Nothing Then
                    Grid.DisplayLayout.Bands(0).Columns(HiddenColName).Hidden = True
                End If
                'Spalte für PictureBox anlegen
                Grid.DisplayLayout.Bands(0).Columns(ColNameIcon).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Image
                Grid.DisplayLayout.Bands(0).Columns(ColNameIcon).Header.Caption = ""
                Grid.DisplayLayout.Bands(0).Columns(ColNameIcon).MinWidth = 20
                Grid.DisplayLayout.Bands(0).Columns(ColNameIcon).Width = 20
                Grid.DisplayLayout.Bands(0).Columns(ColNameIcon).MaxWidth = 20
                Grid.DisplayLayout.Bands(0).Columns(ColNameIcon).Header.VisiblePosition = 0
                Grid.DisplayLayout.Bands(0).Columns(ColNameIcon).LockedWidth = True

                Grid.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
            End If
            'rem --  Spalten verstecken
            If visibleColsList Is Nothing OrElse Me._dataTable Is Nothing Then
                ' Default rule without a column list: columns 3 up to the second-to-last stay
                ' hidden. For example, with 8 columns, indexes 3 to 6 are hidden and index 7 stays
                ' visible. With 4 or fewer columns, the loop does nothing.
                If Grid.DisplayLayout.Bands(0).Columns.Count > 3 Then
                    For i = 3 To Grid.DisplayLayout.Bands(0).Columns.Count - 2 _
                       Step 1
                        ' Name , DocName=0, DocId =1, aus Views, Filename=2, Noch Unsichtber
                        Grid.DisplayLayout.Bands(0).Columns(i).Hidden = True
                    Next
                End If
            Else
                ' Each table column is placed at its position in visibleColsList, or hidden if it
                ' is not listed.
                For Each col As DataColumn In Me._dataTable.Columns
                    Dim colIndex As Integer

                    If col.ColumnName = ColNameIcon Then
                        colIndex = 0
                    Else
                        Dim visibleCol = visibleColsList.FirstOrDefault(Function(c) c.Name = col.ColumnName)
                        ' IndexOf returns -1 when FirstOrDefault found nothing, which sends the
                        ' column to the hidden branch below.
                        colIndex = visibleColsList.IndexOf(visibleCol)
                    End If

                    If colIndex > -1 Then
                        ' Icon-Spalte ist nicht in visibleColsList, deshalb wird sie hier verschoben.
                        If col.ColumnName <> ColNameIcon Then
                            ' Shifts listed columns one place right because the icon owns position
                            ' 0. For example, a list of Name, Date gives Name position 1 and Date
                            ' position 2.
                            colIndex += 1
                        End If
                        Grid.DisplayLayout.Bands(0).Columns(col.ColumnName).Header.VisiblePosition = colIndex
                    Else
                        Grid.DisplayLayout.Bands(0).Columns(col.ColumnName).Hidden = True
                    End If
                Next
            End If

            ' Applied last so the icon stays visible and the helper columns stay hidden whatever
            ' the list or default rule did above.
            If Grid.DisplayLayout.Bands(0).Columns.Count >
               0 Then
                Grid.DisplayLayout.Bands(0).Columns(ColNameIcon).Hidden = False
                Grid.DisplayLayout.Bands(0).Columns(ColFilename).Hidden = True
                Grid.DisplayLayout.Bands(0).Columns(ColDirname).Hidden = True
                Grid.DisplayLayout.Bands(0).Columns(ColFilesize).Hidden = True
                Grid.DisplayLayout.Bands(0).Columns(ColFilecount).Hidden = True
                Grid.DisplayLayout.Bands(0).Columns(ColFilelastmodified).Hidden = True

            End If
        End If

    End Sub

    Friend Overloads Sub InitializeData(dt As DataTable, tableAlias As String, dataGis As IGisData)
        ' Without a column list, InitializeControl falls back to its default hiding rule.
        InitializeData(dt, tableAlias, Nothing, dataGis)
    End Sub

    Public Overloads Sub InitializeData(dt As DataTable, ByVal tableAlias As String, visibleColsList As List(Of Column), dataGis As IGisData
                                       )
        Me._dataTable = dt
        Me._dataTableAlias = tableAlias
        Me._dataGis = dataGis

        If String.IsNullOrEmpty(tableAlias) Then
            Me._dataTableAlias = dt.TableName
        End If
        ' The icon column is typed Bitmap and must exist before SetIcons writes images into it.
        If Me._dataTable.Columns(ColNameIcon) Is Nothing Then
            Me._dataTable.Columns.Add(ColNameIcon, GetType(Bitmap))
        End If
        SetIcons()

        Dim _fdNames As New List(Of String)
        For Each dtCol As DataColumn In Me._dataTable.Columns
            _fdNames.Add(dtCol.ColumnName)
        Next
        ' The name, directory and size columns are added untyped (String); count and last-modified
        ' get Integer and DateTime so they hold the values SetFileInfos writes.
        If Me._dataTable.Columns(ColFilename) Is Nothing Then
            Me._dataTable.Columns.Add(ColFilename)
        End If
        If _dataTable.Columns(ColDirname) Is Nothing Then
            Me._dataTable.Columns.Add(ColDirname)
        End If
        If Me._dataTable.Columns(ColFilesize) Is Nothing Then
            Me._dataTable.Columns.Add(ColFilesize)
        End If
        If Me._dataTable.Columns(ColFilecount) Is Nothing Then
            Me._dataTable.Columns.Add(New DataColumn(ColFilecount, GetType(Integer)))
        End If
        If Me._dataTable.Columns(ColFilelastmodified) Is Nothing Then
            Me._dataTable.Columns.Add(New DataColumn(ColFilelastmodified, GetType(DateTime)))
        End If

        ' FileInfos einsetzen mit True geht nur wenn --- -editable ist.
        SetFileInfos()
        ' Accepts the icon and file-detail values just written so they do not show up as pending
        ' changes of the table.
        Me._dataTable.AcceptChanges()

        Me.Grid.DataSource = Me._dataTable
        ' Mirrors the view's add and delete permissions onto the grid so the grid offers no action
        ' the view would reject.
        If Not Me._dataTable.DefaultView.AllowNew Then
            AllowNew = False
        End If
        If Not Me._dataTable.DefaultView.AllowDelete Then
            AllowDelete = False
        End If

        ' Runs after DataSource is set, because the band and its columns exist only once the grid
        ' is bound.
        Call InitializeControl(visibleColsList)
        RaiseEvent RowCountChanged(GetRowCount())
    End Sub

    ''' <summary>
    ''' Asks for confirmation with the alias filled into the message, deletes the active row without
    ''' the grid's own prompt, and then moves the selection.
    ''' </summary>
    Public Sub DeleteActiveRow()
        Try
            Dim Msg As String = DLG_0226
            Msg = String.Format(Msg, _dataTableAlias)

            If MessageBox.ShowYesNo(Msg) = DialogResult.Yes Then
                Dim oRowIndex As Integer = Grid.ActiveRow.Index
                Grid.ActiveRow.Delete(False)
                RaiseEvent RowCountChanged(GetRowCount())
                ' Keeps the selection at the same index, clamped to the last row. For example,
                ' deleting index 4 of 5 rows leaves 4 rows, and index min(4, 3) = 3 becomes
                ' active.
                If Grid.Rows.Count <> 0 Then
                    'Neuen ActiveRow festlegen
                    Grid.ActiveRow = Grid.Rows(Math.Min(oRowIndex, _
                                       (Grid.Rows.Count - 1)))
                Else
                    ' Tells the host the grid is now empty, since no row is left to activate.
                    RaiseEvent LastDocumentDeleted()
                End If
            End If

        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

#Region "Eventhandler"

    ''' <summary>
    ''' Creates a new document through the dialog. OK refreshes icons, details and the count; any
    ''' other result removes the row the AddNewDocument handler added.
    ''' </summary>
    Private Sub AddEventHandler(ByVal ctlSelectionName As String) Handles MyBase.AddEvent
        Dim docData As New DocumentData
        Dim documentDlg As CynoDor.Win.Dialogs.DocumentDLG = Nothing

        Try
            Dim index As Integer
            RaiseEvent AddNewDocument(
                docData, ctlSelectionName)

            ' Takes the last view position as the new row, relying on the handler having appended
            ' it there before this line.
            index = _dataTable.DefaultView.Count - 1
            docData.DTTableView = _dataTable.DefaultView
            docData.IsNew = True
            docData.Index = index

            documentDlg =
                New DocumentDLG(docData,
                                AddressOf Tools.TabFileHandler,
                                Me.DocProtectedCols,
                                HiddenColName, _dataGis) With
                {
                    .HelpDirectory =
                        ApplicationInfoDev.GetInfo.HelpDirectory,
                    .HelpVersion =
                        ApplicationInfoDev.GetInfo.HelpVersion
                }

            If documentDlg.ShowDialog = DialogResult.OK Then
                'ggf. neues Icon setzen 
                SetIcons()
                SetFileInfos()
                RaiseEvent RowCountChanged(GetRowCount())
            Else
                ' Cancelling deletes the provisional row at the remembered position, so the view
                ' ends as it was before the add.
                _dataTable.DefaultView.Item(index).Delete()
            End If

        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        Finally
            ' The dialog is disposed in all outcomes, including when showing it throws.
            If documentDlg IsNot Nothing Then
                documentDlg.Dispose()
                documentDlg = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handles a row edit request. A click on the icon column opens the referenced item directly;
    ''' any other column opens the edit dialog for that row.
    ''' </summary>
    Private Sub EditEventHandler(ByVal index As Integer,
                                 ByVal columnKey As String,
                                 ByVal ctlSelectionName As String,
                                 currentRow As DataRow) Handles MyBase.RowEditEvent

        Dim documentDlg As DocumentDLG = Nothing

        Try
            Select Case columnKey
                Case ColNameIcon
                    Dim fileName = ""
                    RaiseEvent GetDocumentFile(index, _dataTable.TableName, fileName)

                    If fileName.IsNotEmpty() Then
                        If IO.File.Exists(fileName) Then
                            Dim isTab As Boolean = False
                            ' TabFileHandler gets the first chance at the file and reports through
                            ' isTab whether it handled it; only otherwise is the file opened
                            ' through the shell.
                            Call Tools.TabFileHandler(fileName, isTab)
                            If Not isTab Then
                                Process.Start(fileName
                                              )
                            End If
                        ElseIf IO.Directory.Exists(fileName) Then
                            ' Directories and hyperlinks are handed to Process.Start, which opens
                            ' them with the system's default handler.
                            Process.Start(fileName)
                        ElseIf Regexp.IsHyperLink(fileName) Then
                            'Link anzeigen
                            Process.Start(fileName)
                        Else
                            'Datei nicht vorhanden
                            MessageBox.ShowInfo(String.Format(ERR_0003, fileName))
                        End If
                    Else
                        'Datei nicht vorhanden
                        MessageBox.ShowInfo(String.Format(ERR_0003,
                                                          fileName))
                    End If
                ' Editing goes through the same dialog as adding, but with IsNew False and the
                ' clicked row index.
                Case Else
                    Dim docData As New DocumentData
                    RaiseEvent EditDocument(docData,
                                            _dataTable.TableName)
                    docData.DTTableView = _dataTable.DefaultView
                    docData.IsNew = False
                    docData.Index = index

                    documentDlg =
                        New DocumentDLG(docData,
                                        AddressOf Tools.TabFileHandler,
                                        Me.DocProtectedCols,
                                        HiddenColName, _dataGis) With
                        {
                            .HelpDirectory =
                                ApplicationInfoDev.GetInfo.HelpDirectory,
                            .HelpVersion =
                                ApplicationInfoDev.GetInfo.HelpVersion
                        }

                    If documentDlg.ShowDialog = DialogResult.OK Then
                        ' The dialog can ask for deletion; the active row is removed here rather
                        ' than by the dialog, and the new count is reported.
                        If documentDlg.DeleteItem Then
                            Grid.ActiveRow.Delete(False)
                            RaiseEvent RowCountChanged(GetRowCount())
                        End If
                    End If

                    ' Icons and details are only recomputed when the table has changes, so a
                    ' dialog closed without edits costs no file system access.
                    If DataTableHasChanges(_dataTable) Then
                        'ggf. neues Icon setzen 
                        SetIcons()
                        SetFileInfos()
                    End If
            End Select


        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        Finally
            If documentDlg IsNot Nothing Then
                documentDlg.Dispose()
                documentDlg = Nothing
            End If
        End Try
    End Sub

    Private Sub GridInitializeRow(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs)
        Try
            ' Every cell of the row gets the same tooltip, built from the hidden helper columns. A
            ' line is added for each non-empty value, so a hyperlink row with no file details gets
            ' an empty tooltip.
            For Each oCurrentCell As Infragistics.Win.UltraWinGrid.UltraGridCell In e.Row.Cells
                Dim oSB As New Text.StringBuilder
                If Not String.IsNullOrEmpty(oCurrentCell.Row.Cells(ColFilename).Text) Then
                    oSB.AppendLine(DLG_0279 & ": " & oCurrentCell.Row.Cells(ColFilename).Text)
                End If
                If Not String.IsNullOrEmpty(oCurrentCell.Row.Cells(ColDirname).Text) Then
                    oSB.AppendLine(DLG_0278 & ": " & oCurrentCell.Row.Cells(ColDirname).Text)
                End If
                If Not String.IsNullOrEmpty(oCurrentCell.Row.Cells(ColFilesize).Text) Then
                    oSB.AppendLine(DLG_0398 & ": " & oCurrentCell.Row.Cells(ColFilesize).Text)
                End If
                If Not String.IsNullOrEmpty(oCurrentCell.Row.Cells(ColFilecount).Text) Then
                    oSB.AppendLine(DLG_0412 & ": " & oCurrentCell.Row.Cells(ColFilecount).Text)
                End If
                If Not String.IsNullOrEmpty(oCurrentCell.Row.Cells(ColFilelastmodified).Text) Then
                    ' Uses the cell Value rather than Text, so the date is formatted by CStr with
                    ' the current culture.
                    oSB.AppendLine(DLG_0399 & ": " & CStr(oCurrentCell.Row.Cells(ColFilelastmodified).Value))
                End If
                oCurrentCell.ToolTipText = oSB.ToString
            Next
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Walks the DefaultView in order, asks the host for each row's path by view position, and
    ''' stores a small image for it.
    ''' </summary>
    Private Sub SetIcons()
        Dim row As Integer = -1
        Dim fileInfos As FileTypeProps
        Dim fileName As String = Nothing
        Dim hasAllowEdit As Boolean = False

        ' A read-only view is made editable just for this pass and restored in the Finally block.
        ' AcceptChanges there keeps the written images from counting as row changes.
        If Not Me._dataTable.DefaultView.AllowEdit Then
            Me._dataTable.DefaultView.AllowEdit = True
            hasAllowEdit = True
        End If

        Try
            For Each dtRowView As DataRowView In _
                Me._dataTable.DefaultView

                row += 1
                ' fileName is not reset between rows, so a handler that leaves it untouched keeps
                ' the previous row's path.
                RaiseEvent GetDocumentFile(row,
                                           Me._dataTable.TableName,
                                           fileName)
                If fileName.IsNotEmpty() Then
                    fileInfos = GetFileType(fileName)
                Else
                    ' Empty paths are classed NotExists, which matches no case below, so the row
                    ' gets no image.
                    fileInfos.FullName = fileName
                    fileInfos.Typ = FileTypeProps.Type.NotExists
                End If

                Dim img As Image = Nothing

                Select Case fileInfos.Typ
                    Case FileTypeProps.Type.File
                        ' A path classed as file or directory whose target is missing gets the
                        ' "image.notfound" image instead of a type icon.
                        If IO.File.Exists(fileName) Then
                            img = ImageHelper.GetFileImage(fileName, ImageHelper.ImageSize.Small)
                        Else
                            img = ImageHelper.GetFileImage("image.notfound",
                                                           ImageHelper.ImageSize.Small)
                        End If

                    Case FileTypeProps.Type.Directory
                        If IO.Directory.Exists(fileName) Then
                            img =
                                ImageHelper.GetDirectoryImage(ImageHelper.ImageSize.Small)
                        Else
                            img = ImageHelper.GetFileImage("image.notfound",
                                                           ImageHelper.ImageSize.Small)
                        End If

                    Case FileTypeProps.Type.HyperLink
                        If Regexp.IsHyperLink(fileName) Then
                            img =
                                ImageHelper.GetHyperlinkImage(
                                    ImageHelper.ImageSize.Small)
                        End If

                End Select
                ' Stores the image, or Nothing when no case applied, in the row's "Ico" column.
                dtRowView("Ico") = img
            Next
        Catch ex As Exception
            ' Failures are only written to the protocol, not shown, so a bad path leaves the
            ' remaining rows of this pass without icons.
            ApplicationInfoDev.GetInfo.Protocol.Write(ex)
        Finally
            If hasAllowEdit Then
                Me._dataTable.DefaultView.AllowEdit = False
                Me._dataTable.AcceptChanges()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the helper columns for rows whose path exists on disk, asking the host for each path
    ''' by view position. Rows pointing to missing items or hyperlinks are left untouched.
    ''' </summary>
    Private Sub SetFileInfos()
        Dim row As Integer = -1
        Dim fileName As String = Nothing
        Dim hasAllowEdit As Boolean = False

        If Not Me._dataTable.DefaultView.AllowEdit Then
            Me._dataTable.DefaultView.AllowEdit = True
            hasAllowEdit = True
        End If

        ' There is no Catch here; errors from the file system propagate to the caller, while the
        ' Finally still restores the view's edit permission.
        Try
            For Each dtRowView As DataRowView In
                Me._dataTable.DefaultView

                row += 1
                RaiseEvent GetDocumentFile(
                    row, Me._dataTable.TableName, fileName)

                If IO.Directory.Exists(fileName) Then
                    Dim dirInfo As New IO.DirectoryInfo(fileName)

                    ' For directories, the directory column takes the value of the row's second
                    ' column. The count covers only files directly inside the directory, not in
                    ' subdirectories.
                    dtRowView(ColDirname) = dtRowView(1)
                    dtRowView(ColFilecount) = dirInfo.GetFiles().Length
                    dtRowView(ColFilelastmodified) = dirInfo.LastWriteTime
                ElseIf IO.File.Exists(fileName) Then
                    Dim fileInfo As New IO.FileInfo(fileName)

                    dtRowView(ColFilename) = fileInfo.Name
                    dtRowView(ColFilesize) =
                        InOut.GetFileSize(fileInfo)
                    dtRowView(ColFilelastmodified) = fileInfo.LastWriteTime
                End If
            Next

        Finally
            If hasAllowEdit Then
                Me._dataTable.DefaultView.AllowEdit = False
                Me._dataTable.AcceptChanges()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Counts rows of the whole table, independent of the DefaultView's filter. CurrentRows
    ''' excludes deleted rows still awaiting AcceptChanges, so 5 rows with one deleted give 4.
    ''' </summary>
    Private Function GetRowCount() As Integer
        Dim dvTmp As New DataView(Me._dataTable)
        dvTmp.RowStateFilter = DataViewRowState.CurrentRows
        Return dvTmp.Count
    End Function
End Class
End Namespace
