' A WinForms user control that lists synchronisation records from a Syncronisationsverwaltung in
' the Infragistics grid hosted by BaseGrid, and passes grid and context-menu actions on to its
' owner as events. Initialize creates the manager and runs Init, which adds the two import menu
' items, defines the columns, binds the manager's data table sorted by SyncID descending, and
' applies GridSettings for captions, edit modes and the folder button. Refresh rebinds the table
' and reapplies GridSettings, and SaveChanges passes straight through to the manager. Each event
' handler catches exceptions and shows them through ApplicationInfoDev instead of letting them
' propagate.
Imports System.Windows.Forms
Imports CynoDor.Data.Tables.User
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports CynoDor.Extensions
Imports CynoDor.Win.Controls
Imports CynoDor.Resources

Namespace Controls
Public Class SynchronControl
    ''' <summary>
    ''' Stays Nothing until Initialize runs, so GetDefaultPath, Refresh, SaveChanges and the grid
    ''' setup all need Initialize to be called first.
    ''' </summary>
    Dim _syncronVerwaltung As Syncronisationsverwaltung
    ''' <summary>
    ''' Both menu items exist from construction but join the grid's context menu only in Init, so
    ''' the visibility and enable properties can be set before or after Initialize.
    ''' </summary>
    Private WithEvents _tsmiImport As New ToolStripMenuItem
    Private WithEvents _tsmiImportVerwerfen As New ToolStripMenuItem
    ''' <summary>
    ''' Read only inside GridSettings, so a change takes effect at the next Init or Refresh.
    ''' </summary>
    Public EnablePathSelect As Boolean = True

    Sub New()
        InitializeComponent()

        Try
            BaseGrid.InitDockStyle(True)
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each call creates a new manager and binds the grid to that manager's table, replacing
    ''' whatever the grid showed before.
    ''' </summary>
    Friend Sub Initialize()
        _syncronVerwaltung = New Syncronisationsverwaltung()

        Init()
    End Sub

    Private Sub Init()
        Dim editables As New List(Of String)
        Dim colList As New List(Of BaseGrid.Column)

        BaseGrid.ContextMenuStrp.Items.Add(_tsmiImport)
        BaseGrid.ContextMenuStrp.Items.Add(_tsmiImportVerwerfen)

        ' The column names all come from ColNames, and GridSettings later looks up each of these
        ' same names in band 0.
        colList.Add(New BaseGrid.Column() With {.Name = Syncronisationsverwaltung.ColNames.SyncID$})
        colList.Add(New BaseGrid.Column() With {.Name = Syncronisationsverwaltung.ColNames.ExportDate$})
        colList.Add(New BaseGrid.Column() With {.Name = Syncronisationsverwaltung.ColNames.ExportTime$})
        colList.Add(New BaseGrid.Column() With {.Name = Syncronisationsverwaltung.ColNames.Folder$})
        colList.Add(New BaseGrid.Column() With {.Name = Syncronisationsverwaltung.ColNames.Description$})
        colList.Add(New BaseGrid.Column() With {.Name = Syncronisationsverwaltung.ColNames.Group$})
        colList.Add(New BaseGrid.Column() With {.Name = Syncronisationsverwaltung.ColNames.UserName$})
        colList.Add(New BaseGrid.Column() With {.Name = Syncronisationsverwaltung.ColNames.ImportDate$})

        ' Description is the only editable column, which matches GridSettings giving AllowEdit to
        ' Description alone. Folder gets its value through the cell button instead.
        editables.Add(Syncronisationsverwaltung.ColNames.Description$)
        BaseGrid.EditableCols = editables

        BaseGrid.ColumnsList = colList

        _tsmiImport.Text = Resources.Resources.DLG_0357
        _tsmiImportVerwerfen.Text = Resources.Resources.DLG_0397

        BaseGrid.DataSource = _syncronVerwaltung.SyncManagerDatatable
        BaseGrid.SortColKey = Syncronisationsverwaltung.ColNames.SyncID$
        BaseGrid.SortIndicator = SortIndicator.Descending
        BaseGrid.InitCtlLayout(True, False, True, True)

        'Init row selecter
        BaseGrid.Grid.DisplayLayout.Override.RowSelectors = DefaultableBoolean.True

        ' The current row appearance is copied, changed and assigned back, so only the disabled
        ' fore colour changes and the other row settings carry over.
        Dim appearance As Infragistics.Win.Appearance = CType(BaseGrid.Grid.DisplayLayout.Override.RowAppearance.Clone(), Infragistics.Win.Appearance)
        appearance.ForeColorDisabled = Color.DimGray
        BaseGrid.Grid.DisplayLayout.Override.RowAppearance = appearance
        GridSettings()
    End Sub

    ''' <summary>
    ''' Does nothing when the table is empty, so it is harmless before any data is loaded.
    ''' </summary>
    Friend Sub ActivateFirstGridRow()
        Try
            If BaseGrid.Grid.Rows.Count > 0 Then
                BaseGrid.Grid.ActiveRow = BaseGrid.Grid.Rows(0)
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub BaseGridAfterRowSelect(ByVal aktiveRow As UltraGridRow) Handles BaseGrid.AfterRowSelect
        Try
            RaiseEvent AfterRowSelect(aktiveRow)
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only buttons in the Folder column open the dialog. It starts at the manager's default path
    ''' for the row's group. A Nothing group value converts to the empty string given as the
    ''' default. On OK the chosen path is written into the bound cell and AfterRowSelect is raised
    ''' again, so listeners see the changed row. Cancel leaves the cell as it was.
    ''' </summary>
    Private Sub BaseGridClickCellButton(sender As Object, e As CellEventArgs) Handles BaseGrid.ClickCellButton
        Try
            If e.Cell.Column.Key <> Syncronisationsverwaltung.ColNames.Folder$ Then
                Return
            End If

            Dim gruppe = ObjectExtensions.ConvertToString(e.Cell.Row.Cells(Syncronisationsverwaltung.ColNames.Group$).Value, "")
            Dim standardPath = Me.GetDefaultPath(gruppe)

            Dim dialog As New FolderBrowserDialog() With {
                .SelectedPath = standardPath,
                .Description = Resources.Resources.DLG_0351
            }

            If dialog.ShowDialog() = DialogResult.OK Then
                e.Cell.Value = dialog.SelectedPath

                RaiseEvent AfterRowSelect(e.Cell.Row)
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The index and data row that BaseGrid passes in are ignored. The owner receives the grid's
    ''' active row instead, which can be Nothing if no row is active.
    ''' </summary>
    Private Sub BaseGridDeleteEvent(index As Integer, ByVal currentRow As DataRow) Handles BaseGrid.RowDeleteEvent
        Try
            Dim activeRow = BaseGrid.Grid.ActiveRow
            RaiseEvent DeleteRow(activeRow)
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub TsmImportVerwerfenClick(sender As Object, e As EventArgs) Handles _tsmiImportVerwerfen.Click
        Try
            RaiseEvent VerwerfeImport()
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub TsmImportClick(sender As Object, e As EventArgs) Handles _tsmiImport.Click
        Try
            RaiseEvent StarteImport()
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both parameters are ByRef, so the colours set here flow back to BaseGrid: RGB 252, 143, 112
    ''' as the background. Black is also used for the disabled text, so the active row stays
    ''' readable despite the DimGray set in Init.
    ''' </summary>
    Private Sub BaseGridInitializeLayoutActiveRow(ByRef activeRowApp As Infragistics.Win.Appearance, ByRef activeRowBackColor As Color) Handles BaseGrid.InitializeLayoutActiveRow
        Try
            Dim color = Drawing.Color.FromArgb(252, 143, 112)

            activeRowApp.BackColor = color
            activeRowApp.ForeColor = Drawing.Color.Black
            activeRowApp.ForeColorDisabled = Drawing.Color.Black

            activeRowBackColor = color
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private ReadOnly Property GetDefaultPath(gruppe As String) As String
        Get
            Return _syncronVerwaltung.GetDefaultPath(gruppe)
        End Get
    End Property

#Region " Properties "

    Friend ReadOnly Property Syncronisationsverwaltung() As Syncronisationsverwaltung
        Get
            Return _syncronVerwaltung
        End Get
    End Property

    ''' <summary>
    ''' The setter shows or hides both import items together, while the getter reports only the
    ''' import item. Enabling the discard item is controlled separately through
    ''' ContextMenuVerwerfenEnable.
    ''' </summary>
    Friend Property ContextMenuImportVisible() As Boolean
        Get
            Return _tsmiImport.Visible
        End Get
        Set(ByVal value As Boolean)
            _tsmiImportVerwerfen.Visible = value
            _tsmiImport.Visible = value
        End Set
    End Property

    Friend Property ContextMenuVerwerfenEnable() As Boolean
        Get
            Return _tsmiImportVerwerfen.Enabled
        End Get
        Set(ByVal value As Boolean)
            _tsmiImportVerwerfen.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Controls BaseGrid's own delete item, whose click eventually surfaces here as the DeleteRow
    ''' event.
    ''' </summary>
    Friend Property ContextMenuDeleteVisible() As Boolean
        Get
            Return BaseGrid.TsmDelete.Visible
        End Get
        Set(ByVal value As Boolean)
            BaseGrid.TsmDelete.Visible = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Unlike Init, this binds through BaseGrid.Grid directly and does not rerun InitCtlLayout.
    ''' GridSettings is applied again so that captions, edit modes and the folder button hold for
    ''' the newly bound table.
    ''' </summary>
    Friend Sub Refresh()
        BaseGrid.Grid.DataSource = _syncronVerwaltung.SyncManagerDatatable
        GridSettings()
    End Sub

    ''' <summary>
    ''' Expects band 0 to contain every ColNames column listed in Init. Indexing a column key that
    ''' is missing would throw, and the callers Init and Refresh have no handler of their own.
    ''' </summary>
    Private Sub GridSettings()
        Dim button As New Infragistics.Win.Appearance() With {.Image = Resource.GetResourceIcon("CynoDor.OpenDirectory.ico")}

        With BaseGrid.Grid.DisplayLayout.Bands(0)

            'SyncID
            .Columns(Syncronisationsverwaltung.ColNames.SyncID$).Header.Caption = Resources.Resources.DLG_0156
            .Columns(Syncronisationsverwaltung.ColNames.SyncID$).CellActivation = Activation.NoEdit
            .Columns(Syncronisationsverwaltung.ColNames.SyncID$).MinWidth = 30

            'ExportDate
            .Columns(Syncronisationsverwaltung.ColNames.ExportDate$).Header.Caption = Resources.Resources.DLG_0358
            .Columns(Syncronisationsverwaltung.ColNames.ExportDate$).CellActivation = Activation.NoEdit

            'ExportTime
            .Columns(Syncronisationsverwaltung.ColNames.ExportTime$).Header.Caption = Resources.Resources.DLG_0359
            .Columns(Syncronisationsverwaltung.ColNames.ExportTime$).CellActivation = Activation.NoEdit

            'Folder
            .Columns(Syncronisationsverwaltung.ColNames.Folder$).Header.Caption = Resources.Resources.DLG_0278

            'Description
            .Columns(Syncronisationsverwaltung.ColNames.Description$).Header.Caption = Resources.Resources.DLG_0360
            .Columns(Syncronisationsverwaltung.ColNames.Description$).CellActivation = Activation.AllowEdit

            'Group
            .Columns(Syncronisationsverwaltung.ColNames.Group$).Header.Caption = Resources.Resources.DLG_0100
            .Columns(Syncronisationsverwaltung.ColNames.Group$).CellActivation = Activation.NoEdit

            'UserName
            .Columns(Syncronisationsverwaltung.ColNames.UserName$).Header.Caption = Resources.Resources.DLG_0309
            .Columns(Syncronisationsverwaltung.ColNames.UserName$).CellActivation = Activation.NoEdit

            ' When true, Folder cells get an edit button with the directory icon, and clicks reach
            ' BaseGridClickCellButton. When false, the default style shows no button, so the
            ' folder dialog cannot be opened.
            If EnablePathSelect Then
                .Columns(Syncronisationsverwaltung.ColNames.Folder$).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                .Columns(Syncronisationsverwaltung.ColNames.Folder$).CellButtonAppearance = button
            Else
                .Columns(Syncronisationsverwaltung.ColNames.Folder$).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default

            End If

            'ImportDate
            .Columns(Syncronisationsverwaltung.ColNames.ImportDate$).Header.Caption = Resources.Resources.DLG_0361
            .Columns(Syncronisationsverwaltung.ColNames.ImportDate$).CellActivation = Activation.NoEdit

        End With
    End Sub

    ''' <summary>
    ''' Description edits and chosen folders reach the manager through the bound data table, so this
    ''' single call covers both.
    ''' </summary>
    Friend Sub SaveChanges()
        _syncronVerwaltung.SaveChanges()
    End Sub

#Region " Events "

    ''' <summary>
    ''' Raised both on ordinary row selection and after a folder has been picked for a row.
    ''' </summary>
    Delegate Sub AfterRowSelectEventHandler(aktiveRow As UltraGridRow)
    Event AfterRowSelect As AfterRowSelectEventHandler

    Event StarteImport()

    Event VerwerfeImport()

    ''' <summary>
    ''' Carries the grid's active row at the time of deletion rather than the row BaseGrid reported.
    ''' </summary>
    Delegate Sub DeleteRowEventHandler(gridRow As UltraGridRow)
    Event DeleteRow As DeleteRowEventHandler

#End Region
End Class
End Namespace
