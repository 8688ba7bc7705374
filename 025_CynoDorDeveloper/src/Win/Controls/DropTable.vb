' A labeled combo control lets the user pick a row from a lookup table and writes that row back
' into the record through KarteiBL. The constructor loads the drop-table description, fills the
' list and styles the drop-down; InitializeData then shows the stored value and may apply a
' configured default. Close-up and text-change events both lead into SaveChange, and _oldIndex
' makes sure the same row is not written twice. The list is rebuilt with initKartei False on the
' first Enter, and _listComplete keeps that rebuild from running again.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports CynoDor.Shared.Error
Imports CynoDor.Fehler
Imports CynoDor.Contracts.Developer
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Win.Controls.Grid.FilterableSelectableGrid
Imports CynoDor.Developer.Win.Binding

Namespace Win.Controls

    Friend Class DropTable
        Inherits BaseLabeled
        Implements IDeveloperDataControl

#Region "Member"
        ''' <summary>
        ''' Describes the lookup table: its key column, the columns to list, the drop type and the
        ''' drop-down width.
        ''' </summary>
        Private _dropInfo As KarteiBL.DropTableInfo
        ''' <summary>
        ''' The combo is bound to this view, so a combo row index also indexes the view; SaveChange
        ''' depends on that to find the DataRow.
        ''' </summary>
        Private _dataView As DataView
        ''' <summary>
        ''' When set, every saved selection is applied at once through KarteiBL.ApplyData.
        ''' </summary>
        Private _autoApply As Boolean

        ''' <summary>
        ''' Set after the first rebuild on Enter, so later entries skip the rebuild.
        ''' </summary>
        Private _listComplete As Boolean = False
        ''' <summary>
        ''' Row index last saved or active when the drop-down opened. Row indexes start at 0, so -1
        ''' (no row) and -2 (forced) always differ from a real index and make the next SaveChange
        ''' write.
        ''' </summary>
        Private _oldIndex As Integer

        ''' <summary>
        ''' True while the data source is swapped, so the TextChanged events this raises do not save
        ''' intermediate values.
        ''' </summary>
        Private _initializingComboboxList As Boolean = False
        ''' <summary>
        ''' Stops recursion: the reload in SaveChange's error path can reach SaveChange again
        ''' through SetDefaultValue.
        ''' </summary>
        Private _reloadingAfterError As Boolean = False
#End Region

#Region "Constructor/Initialize"

        ''' <summary>
        ''' Constructor for the designer, with no control info or data.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

        Public Sub New(ByVal ctlInfo As GcfControlInfo,
                       ByVal karteiBL As KarteiBL)

            MyBase.New(ctlInfo, karteiBL)

            Try

                _dropInfo = BL.GetDropTableInfo(ctlInfo)

                InitializeComponent()

                InitializeControl()

            Catch exWarning As CynoDor.Shared.Error.WarningException
                ' Warnings pass through unchanged, and every other failure is wrapped with this
                ' control's info.
                Throw

            Catch ex As Exception
                Throw New Fehler.DeveloperException(Me.CtlInfo, ex)

            End Try

        End Sub

        ''' <summary>
        ''' The list is filled first so that bands and columns exist for InitializeGridLayout.
        ''' ReadOnly must be set before the layout step, because the layout only styles the
        ''' drop-down of an editable control.
        ''' </summary>
        Private Sub InitializeControl()

            InitializeList(True)

            ComboBox.ReadOnly = IsBaseReadonly()

            InitializeGridLayout()

            ComboBox.DisplayStyle = Me.GetDisplayStyle

            ComboBox.Appearance.BackColor = Me.GetBgColor(ComboBox.ReadOnly)

            ' A read-only combo gets a filter that removes its drop-down button.
            ComboBox.CreationFilter = If(ComboBox.ReadOnly, New NoDropDownButtonCreationFilter, Nothing)

            _autoApply = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.StandardValue).ConvertToBoolean(False)
        End Sub

        ''' <summary>
        ''' Acts only when a DefaultValue is configured, the combo is editable and it is still
        ''' empty. The value is "Mode" or "Mode,index". Example: "SelectRow,3" with two rows clamps
        ''' the index to 1, and "SelectFirstRow" selects row 0 only when the list has exactly one
        ''' row.
        ''' </summary>
        Private Sub SetDefaultValue()
            Dim val As String = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.DefaultValue)

            If val.IsEmpty OrElse ComboBox.ReadOnly OrElse ObjectExtensions.ConvertToString(ComboBox.Value).IsNotEmpty Then
                Exit Sub
            End If

            Dim valSplit As String() = val.Split(",")
            Dim defaultRowIndex As Integer = 0

            If valSplit.Count > 1 Then
                If valSplit.Count > 1 Then
                    defaultRowIndex = valSplit(1).ConvertToInt()
                End If

                val = valSplit(0)
            End If

            ' Rebuilds the list before choosing, so the row count includes every value and not
            ' just the first load.
            InitializeList(False)

            Select Case val
                Case "SelectRow"
                    If ComboBox.Rows.Count < 1 Then Exit Sub
                    If defaultRowIndex > ComboBox.Rows.Count - 1 Then
                        defaultRowIndex = ComboBox.Rows.Count - 1
                    End If

                Case "SelectFirstRow"
                    If (ComboBox.Rows.Count <> 1) Then Exit Sub
                    defaultRowIndex = 0

                Case Else
                    Exit Sub
            End Select

            ComboBox.SelectedRow = ComboBox.Rows(defaultRowIndex)
            ' The sentinel -2 makes SaveChange write the default, and the close-up handler is
            ' called with Nothing arguments to reach it.
            _oldIndex = -2
            Cmb1AfterCloseUp(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Fetches the table and wraps it in a view using the configured sort and filter. The view
        ''' replaces the combo's data source, and the current value is kept across the swap.
        ''' </summary>
        Private Sub InitializeList(ByVal initKartei As Boolean)

            Dim table As DataTable = BL.GetDropTableValues(_dropInfo,
                                                           CtlInfo.DbSpalte,
                                                           initKartei, _listComplete)

            _dataView = New DataView(table)
            _dataView.Sort = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.SortCriteria)
            _dataView.RowFilter = CtlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Filter)

            Dim val As Object
            ' The value is saved before the swap and put back afterwards, so a rebuild keeps the
            ' current selection.
            val = ComboBox.Value

            _initializingComboboxList = True
            ComboBox.Value = Nothing
            ComboBox.DataSource = _dataView
            ComboBox.Value = val
            ComboBox.ValueMember = _dropInfo.LinkTabKeyColName
            ComboBox.DisplayMember = "VALUECOL"
            ComboBox.DropDownStyle = UltraComboStyle.DropDown
            _initializingComboboxList = False

            ' Columns exist only once a data source is bound, so the key column is hidden only
            ' when it can be found.
            If ComboBox.DisplayLayout.Bands.Count > 0 AndAlso
               ComboBox.DisplayLayout.Bands(0).Columns.Count > 0 Then

                ComboBox.DisplayLayout.Bands(0).Columns(BL.DataGis.KeyColName).Hidden = True
            End If
        End Sub

        Private Sub InitializeGridLayout()

            ComboBox.Padding = New Size(1, 1)

            If Not ComboBox.ReadOnly Then
                With ComboBox.DisplayLayout
                    .AutoFitStyle = AutoFitStyle.ResizeAllColumns
                    .ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem
                    .BorderStyle = UIElementBorderStyle.Solid
                    .Appearance.BorderColor = Color.DarkGray
                    ComboBox.DropDownWidth = ComboBox.Width

                    If .Bands(0).Columns.Count > 1 Then
                        Dim columnexam As GcfDialogInfo.Column
                        Dim columnAdded As Integer
                        ' For drop types 0 and 1, all columns are hidden and only LinkTabColumns
                        ' are shown, in their listed order under their alias captions. Example:
                        ' link columns A and B get visible positions 0 and 1.
                        If (_dropInfo.DropTyp = 0 OrElse _dropInfo.DropTyp = 1) Then 'im Fall eines Ergänzungswerte- bzw. Textfelds

                            For Each column As UltraGridColumn In .Bands(0).Columns
                                column.Hidden = True
                            Next

                            columnAdded = 0

                            For Each columnexam In _dropInfo.LinkTabColumns

                                .Bands(0).Columns(columnexam.Name).Hidden = False
                                .Bands(0).Columns(columnexam.Name).Header.Caption = columnexam.Alias
                                .Bands(0).Columns(columnexam.Name).Header.VisiblePosition = columnAdded
                                columnAdded = columnAdded + 1

                            Next

                            ' Type 1 also shows the key column and narrows the first column to 25.
                            If (_dropInfo.DropTyp = 1) Then 'im Fall des Textfelds
                                .Bands(0).Columns(_dropInfo.LinkTabKeyColName).Hidden = False
                                .Bands(0).Columns(0).Width = 25
                            End If

                        End If
                        ' Column headers appear only when more than one link column is listed.
                        If _dropInfo.LinkTabColumns.Count > 1 Then
                            .Bands(0).ColHeadersVisible = True
                        Else
                            .Bands(0).ColHeadersVisible = False
                        End If
                    End If
                    ' VALUECOL supplies only the edit text, so it stays out of the drop-down list.
                    .Bands(0).Columns("VALUECOL").Hidden = True

                    ' The drop-down is as wide as the control and grows to DropWidth when that is
                    ' larger.
                    If _dropInfo.DropWidth > ComboBox.Width() Then
                        ComboBox.DropDownWidth = _dropInfo.DropWidth
                    End If

                    .Bands(0).Override.BorderStyleCell = UIElementBorderStyle.None
                    .Bands(0).Override.BorderStyleRow = UIElementBorderStyle.None

                End With
            End If

            With GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.DropDownWindow)
                ComboBox.DisplayLayout.Appearance.ForeColor = .ForeColor
                ComboBox.DisplayLayout.Override.ActiveRowAppearance = ComboBox.DisplayLayout.Appearance
                ComboBox.DisplayLayout.Override.ActiveRowAppearance.BackColor = SystemColors.Window
            End With

        End Sub

#End Region

#Region "OverridableMethods"

        ''' <summary>
        ''' The TextChanged handler is removed while the stored value loads, so loading does not
        ''' count as a user edit, and it is added back afterwards. When no row matches the value,
        ''' the text is cleared and the default is tried.
        ''' </summary>
        Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
            Try
                RemoveHandler ComboBox.TextChanged, AddressOf ComboBox_TextChanged

                ComboBox.Value = BL.GetDataValue(Me.CtlInfo)

                If ComboBox.ActiveRow.IsNotNull() Then

                    If ComboBox.Value.ConvertToString.IsEmpty Then
                        SetDefaultValue()
                    End If

                    ' Records the shown row, so closing the list on that same row does not rewrite
                    ' it.
                    _oldIndex = ComboBox.ActiveRow.Index
                Else
                    ComboBox.Text = String.Empty

                    SetDefaultValue()
                End If

                AddHandler ComboBox.TextChanged, AddressOf ComboBox_TextChanged

            Catch ex As Exception
                Throw New Fehler.DeveloperException(Me.CtlInfo, ex)

            End Try

        End Sub

        ''' <summary>
        ''' Clears only the shown text and leaves _oldIndex as it is.
        ''' </summary>
        Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
            ComboBox.Text = ""
        End Sub
#End Region

#Region "EventFunctions"

        ''' <summary>
        ''' SetDefaultValue also calls this directly with Nothing arguments.
        ''' </summary>
        Private Sub Cmb1AfterCloseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox.AfterCloseUp
            SaveChange()
        End Sub

        ''' <summary>
        ''' Wert in Karteikarte übertragen.
        ''' </summary>
        Private Sub SaveChange()

            ' Receives any message from SetTableDataValue, and a message that is not empty is
            ' shown as info.
            Dim errMsg As String = Nothing

            Try
                If ComboBox.ActiveRow IsNot Nothing Then
                    Dim index As Integer = ComboBox.ActiveRow.Index

                    If index <> _oldIndex Then

                        Dim dataRow As DataRow = _dataView(index).Row
                        KarteiBL.SetTableDataValue(CtlInfo, dataRow, errMsg)
                        ' _oldIndex is updated before the message and the auto-apply, so a later
                        ' event on the same row does not write again.
                        _oldIndex = index

                        If errMsg IsNot Nothing AndAlso errMsg <> "" Then
                            CynoDor.Win.Dialogs.MessageBox.ShowInfo(errMsg)
                        End If

                        If _autoApply Then
                            KarteiBL.ApplyData()
                        End If

                    End If
                End If

            Catch ex As Exception
                ' After a failure the stored value is loaded again so that the display matches the
                ' data. The flag lets only one reload run at a time.
                Info.Message.Show(ex)
                If Not _reloadingAfterError Then
                    _reloadingAfterError = True
                    Try
                        InitializeData()
                    Catch exReload As Exception
                        Info.Message.Show(exReload)
                    Finally
                        _reloadingAfterError = False
                    End Try
                End If
            End Try

        End Sub

        Private Sub DropTableEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
            Try
                If Not ComboBox.ReadOnly Then

                    ' The first Enter on an editable control rebuilds the list with initKartei
                    ' False, and this happens only once.
                    If Not _listComplete Then
                        InitializeList(False)
                        _listComplete = True
                    End If
                End If
            Catch ex As Exception
                Info.Message.Show(ex)
            End Try

        End Sub

        Private Sub ComboBoxBeforeDropDown(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ComboBox.BeforeDropDown
            Try
                ' Records the row at open time so the close-up saves only a real change; -1 means
                ' no row was active.
                If ComboBox.ActiveRow IsNot Nothing Then
                    _oldIndex = ComboBox.ActiveRow.Index
                Else
                    _oldIndex = -1
                End If
            Catch ex As Exception
                Info.Message.Show(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Repeats the read-only styling from InitializeControl whenever the state changes.
        ''' </summary>
        Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly

            ComboBox.ReadOnly = value
            ComboBox.Appearance.BackColor = Me.GetBgColor(ComboBox.ReadOnly)
            ComboBox.CreationFilter = If(value, New NoDropDownButtonCreationFilter, Nothing)

        End Sub

        ''' <summary>
        ''' Each visible column is sized to the content of the visible rows, and hidden columns keep
        ''' their width.
        ''' </summary>
        Private Sub ComboBox_InitializeLayout(ByVal sender As Object, e As InitializeLayoutEventArgs) Handles ComboBox.InitializeLayout
            For Each edcbColumn As UltraGridColumn In e.Layout.Bands(0).Columns
                If edcbColumn.Hidden Then

                Else
                    edcbColumn.PerformAutoResize(PerformAutoSizeType.VisibleRows)
                End If
            Next
        End Sub

        Private Sub ComboBox_TextChanged(sender As Object, e As EventArgs)
            ' Selections and typing save at once, except during a list rebuild.
            If _initializingComboboxList Then Exit Sub

            SaveChange()
        End Sub

#End Region

    End Class
End Namespace
