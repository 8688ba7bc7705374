' Shows a table of dialog-box values in a grid inside a box control and passes the grid's add,
' edit, delete, row-select and button-click events on to KarteiBL. InitializeData loads the table
' through BL, adds a hidden-width dummy column and an image button column moved to the front,
' binds the table to the grid and then styles those two columns. ResetData drops the table so that
' the next load starts fresh. The Dt field is shared state: UpdateCount reads its row count, so
' data must be loaded before the add and delete handlers run. The _selectOnRowChange flag decides
' whether map selection follows row selection or only the button column click.
Imports CynoDor.Data
Imports CynoDor.Extensions
Imports CynoDor.Fehler
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.[Shared].[Error]
Imports CynoDor.Win.Controls
Imports Infragistics.Win.UltraWinGrid

Namespace Win.Controls
Partial Friend Class DialogBox
    Inherits BaseBox
    Implements CynoDor.IDeveloperDataControl


#Region " Properties"

    ''' <summary>
    ''' Nothing means the first load; any other value makes InitializeData take the reload path,
    ''' which unbinds the grid first.
    ''' </summary>
    Private Property Dt As DataTable
    ''' <summary>
    ''' Read once in the constructor, so it cannot change for the life of the control.
    ''' </summary>
    Private ReadOnly _selectOnRowChange As Boolean

#End Region

#Region " Constructors"

    Public Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL, BoxTyp.DialogBox)

        Try

            InitializeComponent()

            ' Must run before InitGrid, which passes this flag to InitCtlLayout.
            _selectOnRowChange = ctlInfo.GetFunktionItemValue(CynoDor.Contracts.Developer.IGcfControlInfo.ItemNameEnum.xExternDockSelInMap).ConvertTo(Of Boolean)(False)

            InitGrid()

        Catch ex As Exception
            ' Any setup failure is rethrown wrapped with this control's info.
            Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
        End Try
    End Sub

    Private Sub InitGrid()
        Me.DialogGrid.InitDockStyle(Me.Dock = DockStyle.Fill)
        ' The layout takes "disallow" flags, so each permission is negated here.
        Me.DialogGrid.InitCtlLayout(Not Me.AllowNew, Not Me.AllowDelete, Not Me.AllowEdit, _selectOnRowChange)

        DialogGrid.Grid.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False

        ' Button column clicks are wired by hand here, not through a Handles clause.
        AddHandler Me.DialogGrid.Grid.ClickCellButton, AddressOf CellButtonClickEventHandler

    End Sub

#End Region

#Region " Karteienverwaltung über das Dialog-Box-Control"

    ''' <summary>
    ''' Every dialog box control receives this event, so only the control whose Id matches opens the
    ''' sub-dialog, and nothing opens when the double-click action is None. The Finally block
    ''' disposes the dialog even when ShowDialog throws; on the early Return subDlg is still
    ''' Nothing.
    ''' </summary>
    Private Sub ShowSubDlg(ByVal ctlId As Long, ByVal subBL As KarteiBL) Handles KarteiBL.ShowSubDialog
        Dim subDlg As Dialogs.KarteiDlg = Nothing
        Try

            If Me.DoubleClickAction = DoubleClickActionEnum.None Then
                Return
            End If

            If ctlId = CtlInfo.Id Then
                subDlg = New Dialogs.KarteiDlg(subBL)
                subDlg.InitDlg()
                subDlg.ShowDialog(Me.ParentForm)
            End If

        Finally
            If (Not subDlg Is Nothing) Then
                subDlg.Dispose()
                subDlg = Nothing
            End If
        End Try

    End Sub

#End Region

#Region " Events"

    Private Sub AddEventHandler(ByVal ctlSelectionName As String) Handles DialogGrid.AddEvent
        Try
            Me.KarteiBL.AddDialogBoxValue(Me.CtlInfo)
            ' Refreshes the header count after the new row is added.
            UpdateCount()
        Catch ex As Exception
            Globals.Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub RowEditEventHandler(ByVal index As Integer, ByVal columnKey As String, ByVal ctlSelectionName As String, ByVal currentRow As DataRow) Handles DialogGrid.RowEditEvent
        Try
            Me.KarteiBL.EditDialogBoxValue(Me.CtlInfo, index, currentRow)
        Catch ex As Exception
            Globals.Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub RowDeleteEventHandler(ByVal index As Integer, ByVal currentRow As DataRow) Handles DialogGrid.RowDeleteEvent
        Try
            ' Deletes only after the user confirms, but the header count is refreshed either way.
            If CynoDor.Win.Dialogs.MessageBox.ShowYesNo(String.Format(CynoDor.Resources.Resources.DLG_0227, CtlInfo.DbSpalte)) = DialogResult.Yes Then
                Me.KarteiBL.DeleteDialogBoxValue(Me.CtlInfo, index, currentRow)
            End If
            UpdateCount()
        Catch ex As Exception
            Globals.Info.Message.Show(ex)
        End Try

    End Sub

    Private Sub RowSelectedHandler(ByVal index As Integer, ByVal ctlIsActive As Boolean, ByVal currentRow As DataRow) Handles DialogGrid.RowSelectedEvent
        Try
            ' BL is told about every index change; the map is only updated when the control is
            ' active and the flag is set.
            Me.KarteiBL.DialogBoxIndexChanged(Me.CtlInfo, index, ctlIsActive, currentRow)

            If ctlIsActive Then
                If _selectOnRowChange Then
                    Me.KarteiBL.SelectInMap(Me.CtlInfo, index.ConvertToInt(-1), currentRow)
                End If
            End If
        Catch ex As Exception
            Globals.Info.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When the flag is set, RowSelectedHandler already selects in the map, so the button click
    ''' returns early to avoid a second selection. Otherwise the index comes from the clicked cell's
    ''' row and the DataRow from the grid's active row.
    ''' </summary>
    Private Sub CellButtonClickEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
        'nur anklickbar, wenn vorher nicht onSelectionChanged getriggert wurde
        If _selectOnRowChange Then Return
        Me.KarteiBL.SelectInMap(Me.CtlInfo, e.Cell.Row.ListIndex.ConvertToInt(-1), Me.DatarowFromUltraGridRow(DirectCast(sender, UltraGrid).ActiveRow))
    End Sub

#End Region

#Region " Control Befehle"
    ''' <summary>
    ''' Nothing until the first SetIsReadOnly call, which captures the grid's own permissions there.
    ''' </summary>
    Private _allowDelete As Boolean?
    Private _allowEdit As Boolean?
    Private _allowNew As Boolean?

    ''' <summary>
    ''' Example: grid AllowEdit True; SetIsReadOnly(True) stores True and turns editing off, and
    ''' SetIsReadOnly(False) restores True. The originals are captured on the first call only.
    ''' </summary>
    Private Sub SetIsReadOnly(value As Boolean) Handles MyBase.SetReadOnly
        If Not _allowDelete.HasValue Then _allowDelete = DialogGrid.AllowDelete
        If Not _allowEdit.HasValue Then _allowEdit = DialogGrid.AllowEdit
        If Not _allowNew.HasValue Then _allowNew = DialogGrid.AllowNew

        If value Then
            DialogGrid.AllowDelete = Not value
            DialogGrid.AllowEdit = Not value
            DialogGrid.AllowNew = Not value
        Else
            DialogGrid.AllowDelete = _allowDelete.Value
            DialogGrid.AllowEdit = _allowEdit.Value
            DialogGrid.AllowNew = _allowNew.Value
        End If

    End Sub

#End Region

#Region " Daten"

    Private Const ButtonCol As String = "ButtonColumn"

    Friend Sub InitializeData()
        Try
            Dim columnList As List(Of GcfDialogInfo.Column) = Nothing

            ' Column widths are remembered before the grid is rebound.
            Me.DialogGrid.RememberColSize()

            'Daten holen
            If (Dt Is Nothing) Then
                ' The last argument is False on the first load and True on a reload.
                Dt = BL.GetDialogBoxValues(Me.CtlInfo, columnList, False)
            Else
                Me.DialogGrid.DataSource = Nothing
                Dt = BL.GetDialogBoxValues(Me.CtlInfo, columnList, True)
            End If

            ' Relies on GetDialogBoxValues having filled columnList; this runs before the Nothing
            ' check on Dt.
            Me.DialogGrid.ColumnsList = (From col As GcfDialogInfo.Column In columnList _
                                       Select New CynoDor.Win.Controls.BaseGrid.Column With {.Name = col.Name, .Alias = col.Alias, .Format = col.Format} _
                                        ).ToList()

            If (Dt Is Nothing) Then
                Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0058, CtlInfo.Id))
            End If

            Dim dummy As DataColumn = Dt.Columns.Add(Me.DialogGrid.ColNameDummy, GetType(System.String))
            dummy.Caption = ""

            ' The view's permissions can only switch grid permissions off, never on.
            If Not Dt.DefaultView.AllowNew Then
                DialogGrid.AllowNew = Dt.DefaultView.AllowNew
            End If
            If Not Dt.DefaultView.AllowEdit Then
                DialogGrid.AllowEdit = Dt.DefaultView.AllowEdit
            End If
            If Not Dt.DefaultView.AllowDelete Then
                DialogGrid.AllowDelete = Dt.DefaultView.AllowDelete
            End If

            Dim btn As DataColumn = Dt.Columns.Add(ButtonCol, GetType(System.Drawing.Bitmap))
            btn.Caption = String.Empty
            ' Ordinal 0 makes the button column the first cell of each row, which the tooltip loop
            ' below relies on.
            btn.SetOrdinal(0)

            ' Marks all loaded rows unchanged before they are bound.
            Dt.AcceptChanges()

            'Datasource setzen
            DialogGrid.DataSource = Dt

            ' The layout has columns only once DataSource is set, so styling waits until after
            ' binding.
            If (DialogGrid.Grid.DisplayLayout.Bands.Count > 0) Then
                If (DialogGrid.Grid.DisplayLayout.Bands(0).Columns.Count > 0) Then
                    ' The dummy column is pinned at 1 pixel in visible position 0, the button
                    ' column at 16 pixels in position 1.
                    Dim coldum As UltraGridColumn = DialogGrid.Grid.DisplayLayout.Bands(0).Columns(DialogGrid.ColNameDummy)
                    coldum.Header.Caption = ""
                    coldum.MinWidth = 1
                    coldum.Width = 1
                    coldum.MaxWidth = 1
                    coldum.Header.VisiblePosition = 0
                    coldum.LockedWidth = True
                    coldum.Hidden = False

                    Dim colbtn As UltraGridColumn = DialogGrid.Grid.DisplayLayout.Bands(0).Columns(ButtonCol)
                    colbtn.Header.Caption = ""
                    colbtn.MinWidth = 16
                    colbtn.Width = 16
                    colbtn.MaxWidth = 16
                    colbtn.Header.VisiblePosition = 1
                    colbtn.LockedWidth = True
                    colbtn.Hidden = False
                    colbtn.Style = ColumnStyle.Button
                    colbtn.ButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
                    colbtn.CellButtonAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
                    colbtn.CellButtonAppearance.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
                    colbtn.CellButtonAppearance.BackColorDisabled = SystemColors.HighlightText
                    colbtn.CellButtonAppearance.BackColor = SystemColors.HighlightText
                    colbtn.CellButtonAppearance.Image = CynoDor.Resources.Resources.resultset_next

                    ' Cells(0) is the button column because of the SetOrdinal(0) call above.
                    For ur As Integer = 0 To DialogGrid.Grid.Rows.Count - 1
                        DialogGrid.Grid.Rows(ur).Cells(0).ToolTipText = "Eintrag selektieren"
                    Next ur

                End If
            End If

            For Each column As GcfDialogInfo.Column In columnList
                ' Only columns with a format get an input mask.
                If column.Format.IsNotEmpty Then SetFormatAndAttachment(column)
            Next

            UpdateCount()

        Catch ex As Exception
            Throw New Fehler.DeveloperException(CtlInfo, ex)
        End Try
    End Sub

    Private Sub IDeveloperDataControl_InitializeData() Implements CynoDor.IDeveloperDataControl.InitializeData
        InitializeData()
    End Sub

    Friend Sub SetFormatAndAttachment(ByVal column As GcfDialogInfo.Column)

        ' Each character that an Infragistics input mask treats as a placeholder is prefixed with
        ' a backslash; for example "A-9" becomes "\A-\9". The inserted backslashes hold none of
        ' the replaced characters, so the order of the calls does not matter.
        Dim infragisticsFormat = column.Format _
        .Replace("a", "\a") _
        .Replace("A", "\A") _
        .Replace("C", "\C") _
        .Replace("n", "\n") _
        .Replace("9", "\9") _
        .Replace("&", "\&") _
        .Replace("?", "\?") _
        .Replace("#", "\#") _
        .Replace("<", "\<") _
        .Replace(">", "\>")

        Dim fmt = Me.KarteiBL.GetInputMask(infragisticsFormat)

        DialogGrid.InitGridMask(column.Name, fmt.InputMask)
    End Sub

    Friend Sub ResetData()
        ' With Dt back to Nothing, the next InitializeData takes the first-load path; UpdateCount
        ' needs Dt loaded again before it runs.
        Me.Dt = Nothing
        Me.DialogGrid.DataSource = Me.Dt
    End Sub

    Private Sub IDeveloperDataControl_ResetData() Implements CynoDor.IDeveloperDataControl.ResetData
        ResetData()
    End Sub

    Private Sub UpdateCount()
        Dim cnt = Dt.Rows.Count
        ' The header shows the row count of Dt, including rows the grid might not display.
        SetBoxHeaderWithNameAndCount(CStr(cnt))
    End Sub

    Private Function DatarowFromUltraGridRow(ugrow As UltraGridRow) As DataRow
        ' Assumes every grid row is bound to a DataRowView of Dt.
        Return DirectCast(ugrow.ListObject, DataRowView).Row
    End Function

#End Region

End Class
End Namespace
