' Shows the dialog-box values held by KarteiBL in a grid and passes the grid's add, edit, delete,
' select and button-click events back to KarteiBL. The constructor reads the select-on-row-change
' flag before InitGrid, which needs it for the grid layout. InitializeData then loads the table
' into Dt, adds a 1-pixel dummy column and a leading button column, binds the grid and sets input
' masks. UpdateCount reads Dt, so it needs InitializeData to have run. SetIsReadOnly saves the
' grid's original permissions on its first call so it can restore them later.
Imports Infragistics.Win.UltraWinGrid

Namespace Controls
Partial Friend Class DialogBox
    Inherits BaseBox
    Implements CynoDor.IDeveloperDataControl

    ''' <summary>
    ''' Opens a modal sub-dialog only when KarteiBL raises the event for this control's own id and
    ''' the double-click action is not None; the Finally block disposes the form even if InitDlg or
    ''' ShowDialog throws.
    ''' </summary>
    Private Sub ShowSubDlg(ctlId As Long, subBL As Project.Management.Shared.KarteiBL) Handles KarteiBL.ShowSubDialog
        Dim frm As Developer.Win.Dialogs.KarteiDlg = Nothing
        Try
            If DoubleClickAction = DoubleClickActionEnum.None Then
                'mach einfach nichts
            ElseIf ctlId = CtlInfo.Id Then
                frm = New Developer.Win.Dialogs.KarteiDlg(subBL)
                frm.InitDlg()
                frm.ShowDialog(ParentForm)
            End If
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try
    End Sub

#Region " private members "
    Private _Dt As DataTable
    Private Const ButtonCol As String = "ButtonColumn"
#End Region

#Region " constructor "
    ''' <summary>
    ''' Set once in the constructor. When True, selecting a row in an active control calls
    ''' SelectInMap and the cell button does nothing; when False, only the button column calls
    ''' SelectInMap.
    ''' </summary>
    Private ReadOnly _selectOnRowChange As Boolean

#Region " public constructor "

    Sub New(ctlInfo As GcfControlInfo, karteiBL As Project.Management.Shared.KarteiBL)
        MyBase.New(ctlInfo, karteiBL, BoxTyp.DialogBox)

    Try
      ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()

            ' False is the fallback passed to the conversion. It is read before InitGrid, which
            ' passes it to the grid layout.
            _selectOnRowChange = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.ListBoxSelectOnRowChange).ConvertTo(Of Boolean)(False)

            InitGrid()
        Catch ex As Exception
            Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
        End Try

    End Sub
#End Region
  Private Sub InitGrid()
    DialogGrid.InitDockStyle(Me.Dock = DockStyle.Fill)
    ' The layout takes "no new / no delete / no edit" flags, so the Allow properties are passed
    ' negated.
    DialogGrid.InitCtlLayout(Not AllowNew, Not AllowDelete, Not AllowEdit, _selectOnRowChange)

    'hide rowselectors
    DialogGrid.Grid.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False

    ' The button column that InitializeData adds raises ClickCellButton, which is routed to this
    ' handler.
    AddHandler DialogGrid.Grid.ClickCellButton, AddressOf CellButtonClickEventHandler
  End Sub

#End Region

#Region " private methods "

  ''' <summary>
  ''' KarteiBL adds the new record with the values supplied for this control, then the header count
  ''' is refreshed; errors are shown to the user and not rethrown.
  ''' </summary>
  Private Sub AddEventHandler(ByVal ctlSelectionName As String) Handles DialogGrid.AddEvent
    Try
      'neuer datensatz -> mitgebene werte übernehmen
      KarteiBL.AddDialogBoxValue(Me.CtlInfo)
      UpdateCount()

    Catch ex As Exception
      ApplicationInfoDev.GetInfo.Message.Show(ex)
    End Try
  End Sub

  Private Sub RowEditEventHandler(ByVal index As Integer, ByVal columnKey As String, ByVal ctlSelectionName As String, ByVal currentRow As DataRow) Handles DialogGrid.RowEditEvent
    Try
      'Daten übernehmen
      KarteiBL.EditDialogBoxValue(Me.CtlInfo, index, currentRow)

    Catch ex As Exception
      ApplicationInfoDev.GetInfo.Message.Show(ex)
    End Try
  End Sub

  ''' <summary>
  ''' The count is refreshed whether the user answers Yes or No.
  ''' </summary>
  Private Sub RowDeleteEventHandler(ByVal index As Integer, ByVal currentRow As DataRow) Handles DialogGrid.RowDeleteEvent
    Try
      If CynoDor.Win.Dialogs.MessageBox.ShowYesNo(String.Format(Resources.Resources.DLG_0227, CtlInfo.DbSpalte)) = DialogResult.Yes Then
        KarteiBL.DeleteDialogBoxValue(Me.CtlInfo, index, currentRow)
      End If
      UpdateCount()

    Catch ex As Exception
      ApplicationInfoDev.GetInfo.Message.Show(ex)
    End Try
  End Sub

  Private Sub RowSelectedHandler(ByVal index As Integer, ByVal ctlIsActive As Boolean, ByVal currentRow As DataRow) Handles DialogGrid.RowSelectedEvent
    Try
      KarteiBL.DialogBoxIndexChanged(Me.CtlInfo, index, ctlIsActive, currentRow)
      If ctlIsActive AndAlso _selectOnRowChange Then
        ' The index is converted with a fallback of -1.
        KarteiBL.SelectInMap(Me.CtlInfo, index.ConvertToInt(-1), currentRow)
      End If
    Catch ex As Exception
      ApplicationInfoDev.GetInfo.Message.Show(ex)
    End Try

  End Sub


  Private Sub CellButtonClickEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
    If _selectOnRowChange Then
      'if select on row change is active simply return
    Else
      ' The position comes from the clicked cell's row, but the DataRow is taken from the grid's
      ' ActiveRow.
      KarteiBL.SelectInMap(Me.CtlInfo, e.Cell.Row.ListIndex.ConvertToInt(-1), DatarowFromUltraGridRow(DirectCast(sender, UltraGrid).ActiveRow))
    End If
  End Sub

  ''' <summary>
  ''' Nullable so the first SetIsReadOnly call can tell that the grid's own permissions have not
  ''' been saved yet. Example: AllowEdit is True, read-only True sets it to False, and read-only
  ''' False later restores True.
  ''' </summary>
  Private _allowDelete As Boolean?
  Private _allowEdit As Boolean?
  Private _allowNew As Boolean?

  Private Sub SetIsReadOnly(value As Boolean) Handles MyBase.SetReadOnly

    'set original value if not set yet
    If Not _allowDelete.HasValue Then _allowDelete = DialogGrid.AllowDelete
    If Not _allowEdit.HasValue Then _allowEdit = DialogGrid.AllowEdit
    If Not _allowNew.HasValue Then _allowNew = DialogGrid.AllowNew

    If value = True Then
      DialogGrid.AllowDelete = Not value
      DialogGrid.AllowEdit = Not value
      DialogGrid.AllowNew = Not value
    Else
      DialogGrid.AllowDelete = _allowDelete
      DialogGrid.AllowEdit = _allowEdit
      DialogGrid.AllowNew = _allowNew
    End If
  End Sub

#End Region

#Region " write data "

#Region " public methods "
  Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData

    Try
      Dim columns As List(Of GcfDialogInfo.Column) = Nothing

      ' Column widths are remembered before the data source is replaced.
      DialogGrid.RememberColSize()

      ' The first load passes False to GetDialogBoxValues; a reload unbinds the grid first and
      ' passes True.
      If Dt Is Nothing Then
        Dt = BL.GetDialogBoxValues(Me.CtlInfo, columns, False)
      Else
        DialogGrid.DataSource = Nothing
        Dt = BL.GetDialogBoxValues(Me.CtlInfo, columns, True)
      End If

      'load columns information first
      DialogGrid.ColumnsList = columns.Select(Function(col) New CynoDor.Win.Controls.BaseGrid.Column() With {.Name = col.Name, .[Alias] = col.[Alias], .Format = col.Format}).ToList()

      ' This check comes after ColumnsList is built from columns, which GetDialogBoxValues fills
      ' through its ByRef argument.
      If Dt Is Nothing Then
        Throw New Exception(String.Format(Resources.Resources.ERR_0058, Me.CtlInfo.Id))
      End If

      'add hidden dummy column to the end of the datatable; otherwise infragistics bug messes column attributes
      Dim dummyColumn = Dt.Columns.Add(DialogGrid.ColNameDummy, GetType(String))
      dummyColumn.Caption = ""

      'make sure rows can be edited or delete, etc
      If Dt.DefaultView.AllowNew = False Then DialogGrid.AllowNew = Dt.DefaultView.AllowNew
      If Dt.DefaultView.AllowEdit = False Then DialogGrid.AllowEdit = Dt.DefaultView.AllowEdit
      If Dt.DefaultView.AllowDelete = False Then DialogGrid.AllowDelete = Dt.DefaultView.AllowDelete

      'add a button colum so it is shown as the first column
      Dim buttonColumn As DataColumn = Dt.Columns.Add(ButtonCol, GetType(Drawing.Bitmap))
      buttonColumn.Caption = String.Empty
      buttonColumn.SetOrdinal(0)

      ' Commits pending row changes, so the loaded rows start as Unchanged when the grid is bound.
      Dt.AcceptChanges()

      DialogGrid.DataSource = Dt
      'format button column and dummy column
      If DialogGrid.Grid.DisplayLayout.Bands.Count > 0 Then
        If DialogGrid.Grid.DisplayLayout.Bands(0).Columns.Count > 0 Then
          Dim column As Infragistics.Win.UltraWinGrid.UltraGridColumn = DialogGrid.Grid.DisplayLayout.Bands(0).Columns(DialogGrid.ColNameDummy)
          With column
            .Header.Caption = ""
            .MinWidth = 1
            .Width = 1
            .MaxWidth = 1
            .Header.VisiblePosition = 0 ' make dummy column the first column
            .LockedWidth = True
            .Hidden = False 'don't hide column because otherwise it will get the same hidden column id as the button column
          End With
          column = Nothing

          With DialogGrid.Grid.DisplayLayout.Bands(0).Columns(ButtonCol)
            .Header.Caption = ""
            .MinWidth = 16
            .Width = 16
            .MaxWidth = 16
            .Header.VisiblePosition = 1 ' make button column second column
            .LockedWidth = True
            .Hidden = False
            .Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button
            .ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always
            .CellButtonAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .CellButtonAppearance.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
            .CellButtonAppearance.BackColorDisabled = SystemColors.HighlightText
            .CellButtonAppearance.BackColor = SystemColors.HighlightText
            .CellButtonAppearance.Image = Resources.Resources.resultset_next
          End With

          ' Cells(0) is the button column, because SetOrdinal put it at index 0 of the table.
          For row As Integer = 0 To DialogGrid.Grid.Rows.Count - 1
            DialogGrid.Grid.Rows(row).Cells(0).ToolTipText = "Eintrag selektieren"
          Next row
        End If
      End If

      Dim i As Integer = 0
      ' Only columns with a non-empty format get an input mask.
      For Each column As GcfDialogInfo.Column In columns
        If column.Format.IsNotEmpty Then
          SetFormatAndAttachment(column)
        End If
        i += 1
      Next column
      UpdateCount()

    Catch ex As Exception
      Throw New Fehler.DeveloperException(CtlInfo, ex)
    End Try
  End Sub

  ''' <summary>
  ''' Mask characters in the stored format get a backslash in front before GetInputMask converts the
  ''' format. Example: "99-aa" becomes "\9\9-\a\a". Replacing "a" first is safe because no later
  ''' replacement touches the backslash.
  ''' </summary>
  Friend Sub SetFormatAndAttachment(column As GcfDialogInfo.Column)
    'felder für farben und unterstrichen einstellen
    Dim infragisticsFormat As String = column.Format.Replace("a", "\a").Replace("A", "\A").Replace("C", "\C").Replace("n", "\n"). _
        Replace("9", "\9").Replace("&", "\&").Replace("?", "\?").Replace("#", "\#"). _
        Replace("<", "\<").Replace(">", "\>")
    Dim inputMask As KarteiBL.ControlInputMask = KarteiBL.GetInputMask(infragisticsFormat)
    DialogGrid.InitGridMask(column.Name, inputMask.InputMask)
  End Sub
#End Region

#Region ""
  ''' <summary>
  ''' Clears the table and unbinds the grid.
  ''' </summary>
  Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
    Dt = Nothing
    DialogGrid.DataSource = Dt
  End Sub
#End Region

#Region " private methods "
  ''' <summary>
  ''' The box header shows the control name and the current row count of Dt.
  ''' </summary>
  Private Sub UpdateCount()
    Dim i As Integer = Dt.Rows.Count
    SetBoxHeaderWithNameAndCount(i)
  End Sub

  ''' <summary>
  ''' The grid is bound to a DataTable, so each bound row's ListObject is a DataRowView whose Row is
  ''' the underlying DataRow.
  ''' </summary>
  Private Function DatarowFromUltraGridRow(ugrow As UltraGridRow) As DataRow
    Return DirectCast(ugrow.ListObject, DataRowView).Row
  End Function

  Private Property Dt() As DataTable
    Set(value As DataTable)
      _Dt = value
    End Set
    Get
      Return _Dt
    End Get
  End Property
#End Region

#End Region

End Class
End Namespace
