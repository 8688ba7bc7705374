' A data-bound drop-down list control that loads its rows from a table, shows them in a grid-style
' combo box and writes the chosen row back when the selection changes. Rows are bound through a
' sorted and filtered DataView, and the grid columns are shaped from the drop-table info. A first
' short list is built at construction and rebuilt on first focus. Saves run from close-up and from
' text changes, and both compare the active row index against _oldIndex so an unchanged selection
' is not written twice. When a control is read-only, a creation filter removes the drop-down
' button.
Imports CynoDor.Win.Dialogs

Imports CFG = CynoDor.Contracts.Developer.IGcfControlInfo
Imports System.ComponentModel
Imports Infragistics.Win

Namespace Controls
Partial Friend Class DropTable
    Inherits BaseLabeled
    Implements IDeveloperDataControl

    ''' <summary>
    ''' Read once in the constructor and reused for list loading, key/value column names, column
    ''' layout and drop width.
    ''' </summary>
    Private _dropInfo As KarteiBL.DropTableInfo
    ''' <summary>
    ''' The combo's data source, so a combo row index maps directly to _dataView.Item(index) when
    ''' saving.
    ''' </summary>
    Private _dataView As DataView
    Private _autoApply As Boolean
    Private _listComplete As Boolean = False ' --> OptimizeCharacter: ComboBox
                                             ' wird nicht im InitializeList aufgebaut, sondern erst beim Klick auf das Steuerelement (siehe DropTableEnter)
    Private _initializingComboboxList As Boolean = False
    ''' <summary>
    ''' Guards against recursion when the reload after a failed save fails in turn.
    ''' </summary>
    Private _reloadingAfterError As Boolean = False

    ''' <summary>
    ''' Index of the row last loaded, saved or shown before drop-down (-1 for none, -2 to force a
    ''' save); SaveChange writes only when the active row differs.
    ''' </summary>
    Private _oldIndex As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)

        Try
            ' Fetched before InitializeControl because list loading and layout both depend on it.
            _dropInfo = BL.GetDropTableInfo(ctlInfo)

            InitializeComponent()

            InitializeControl()

        Catch ex As CynoDor.[Shared].[Error].WarningException
            ' Warnings pass through unchanged; any other failure is wrapped with the control info.
            Throw ' Pass the WarningException
        Catch ex As Exception
            Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
        End Try

    End Sub

    Private Sub InitializeControl()
        ' Passes True for the first load; later rebuilds pass False.
        InitializeList(True)
        ComboBox.ReadOnly = Me.IsBaseReadonly
        InitializeGridLayout()
        ComboBox.DisplayStyle = GetDisplayStyle()
        ComboBox.Appearance.BackColor = GetBgColor(ComboBox.ReadOnly)
        ' A read-only combo gets the filter that strips its drop-down button, so it cannot be
        ' opened.
        ComboBox.CreationFilter = If(ComboBox.ReadOnly, New NoDropDownButtonCreationFilter, Nothing)
        _autoApply = CtlInfo.GetFunktionItemValue(CFG.ItemNameEnum.DT_ENA_APPLY).ConvertToBoolean
    End Sub

    Private Sub SetDefaultValue()
        Dim defaultoption As String = CtlInfo.GetFunktionItemValue(CFG.ItemNameEnum.DT_SET_DEFAULT)
        ' Continues only when a default option is configured and the combo is editable.
        If (Not defaultoption.IsEmpty AndAlso Not ComboBox.ReadOnly) = False Then
            Exit Sub
        End If

        ' Applies a default only to an empty value, so a stored selection is never replaced.
        If ComboBox.Value.ConvertToString.IsNotEmpty() Then Exit Sub
        ' The option may carry a row number after a comma, e.g. "SelectRow,3" gives option
        ' "SelectRow" and row 3; without a comma, RowNr stays 0.
        Dim splitStr As String() = defaultoption.Split(","c)
        Dim RowNr As Integer = 0
        If splitStr.Count > 1 Then
            If splitStr.Count > 1 Then
                RowNr = splitStr(1).ConvertToInt
            End If
            defaultoption = splitStr(0)
        End If

        ' Rebuilds the list first so the row count reflects the loaded data.
        InitializeList(False)
        Select Case defaultoption
            Case "SelectRow"
                If ComboBox.Rows.Count < 1 Then Exit Sub
                ' Clamps to the last row: "SelectRow,3" with two rows selects index 1.
                RowNr = If(RowNr > ComboBox.Rows.Count - 1, ComboBox.Rows.Count - 1, RowNr)
            Case "SelectFirstRow"
                ' Only picks a row when exactly one row exists, so it never guesses among several.
                If ComboBox.Rows.Count <> 1 Then Exit Sub
                RowNr = 0
            Case Else
                Exit Sub
        End Select
        ComboBox.SelectedRow = ComboBox.Rows(RowNr)
        ' -2 matches no row index, so the following save always writes the selected default.
        _oldIndex = -2
        Cmb1AfterCloseUp(Nothing, Nothing)

    End Sub

    Private Sub InitializeList(initKartei As Boolean)
        ' --- Daten für die Combobox bereitstellen --------------
        '     (persistent, da für Änderungen verfügbar)
        Dim dropDownTable As DataTable = BL.GetDropTableValues(_dropInfo, CtlInfo.DbSpalte, initKartei, _listComplete)
        _dataView = New DataView(dropDownTable)
        _dataView.Sort = CtlInfo.GetFunktionItemValue(CFG.ItemNameEnum.DT_TRI_SORTIERUNG)
        _dataView.RowFilter = CtlInfo.GetFunktionItemValue(CFG.ItemNameEnum.DT_TRI_FILTER_OPTION)
        ' --- Combobox Liste aufbauen --- := --- is reset after setting datasource to null! ---
        Dim value = ComboBox.Value
        ' Suppresses ComboBox_TextChanged saves while the data source and value are swapped.
        _initializingComboboxList = True
        ComboBox.Value = Nothing
        ComboBox.DataSource = _dataView
        ComboBox.Value = value
        ' Members are set after binding; the value restored above is matched against these
        ' columns.
        ComboBox.ValueMember = _dropInfo.LinkTabKeyColName
        ComboBox.DisplayMember = "VALUECOL"
        ComboBox.DropDownStyle = UltraWinGrid.UltraComboStyle.DropDown
        _initializingComboboxList = False

        If ComboBox.DisplayLayout.Bands.Count > 0 AndAlso ComboBox.DisplayLayout.Bands(0).Columns.Count > 0 Then
            ' Hides this key column whenever the bound band has columns.
            ComboBox.DisplayLayout.Bands(0).Columns(BL.DataGIS.KeyColName).Hidden = True
        End If
    End Sub

    ''' <summary>
    ''' Layout applies only to editable combos except for the font color and active-row appearance
    ''' set below.
    ''' </summary>
    Private Sub InitializeGridLayout()
        ComboBox.Padding = New Size(1, 1)
        If Not ComboBox.ReadOnly Then
            With ComboBox.DisplayLayout
                .AutoFitStyle = UltraWinGrid.AutoFitStyle.ResizeAllColumns
                .ScrollBounds = UltraWinGrid.ScrollBounds.ScrollToLastItem
                .BorderStyle = UIElementBorderStyle.Solid
                .Appearance.BorderColor = Color.DarkGray
            End With
            ' The drop-down is at least as wide as the combo; a larger configured DropWidth widens
            ' it further.
            ComboBox.DropDownWidth = ComboBox.Width
            With ComboBox.DisplayLayout
                If .Bands(0).Columns.Count > 1 Then
                    ' For these drop types all columns are hidden, then only the configured link
                    ' columns are shown in their listed order with their aliases as captions.
                    If _dropInfo.DropTyp = 0 OrElse _dropInfo.DropTyp = KarteiBL.DropTableTyp.WithLookupNumber Then
                        For Each col As UltraWinGrid.UltraGridColumn In .Bands(0).Columns
                            col.Hidden = True
                        Next
                        ' Spaltenpositionen setzen
                        Dim colCounter As Integer = 0
                        For Each colInfo In _dropInfo.LinkTabColumns
                            With .Bands(0).Columns(colInfo.Name)
                                .Hidden = False
                                .Header.Caption = colInfo.Alias
                                .Header.VisiblePosition = colCounter
                            End With
                            colCounter += 1
                        Next
                        ' Lookup-number lists also show the key column and give column 0 a fixed
                        ' width of 25.
                        If _dropInfo.DropTyp = KarteiBL.DropTableTyp.WithLookupNumber Then
                            .Bands(0).Columns(_dropInfo.LinkTabKeyColName).Hidden = False
                            .Bands(0).Columns(0).Width = 25
                        End If
                    End If
                    ' Headers appear only when more than one link column is configured.
                    If _dropInfo.LinkTabColumns.Count > 1 Then
                        .Bands(0).ColHeadersVisible = True
                    Else
                        .Bands(0).ColHeadersVisible = False
                    End If
                End If
                ' VALUECOL is the display member; it feeds the edit text but is hidden in the
                ' drop-down.
                .Bands(0).Columns("VALUECOL").Hidden = True
                If _dropInfo.DropWidth > ComboBox.Width Then
                    ComboBox.DropDownWidth = _dropInfo.DropWidth
                End If
                .Bands(0).Override.BorderStyleCell = UIElementBorderStyle.None
                .Bands(0).Override.BorderStyleRow = UIElementBorderStyle.None
            End With
        End If

        Dim fontStyle = GetDevFontStyle(GcfStyleInfo.DeveloperFontStyleType.DropDownList)
        Me.ComboBox.DisplayLayout.Appearance.ForeColor = fontStyle.ForeColor

        Me.ComboBox.DisplayLayout.Override.ActiveRowAppearance = Me.ComboBox.DisplayLayout.Appearance
        ' The active row keeps the window background so it is not highlighted.
        Me.ComboBox.DisplayLayout.Override.ActiveRowAppearance.BackColor = System.Drawing.SystemColors.Window

    End Sub

    Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        Try
            ' The handler is detached so loading the stored value does not trigger a save.
            RemoveHandler ComboBox.TextChanged, AddressOf Me.ComboBox_TextChanged
            ComboBox.Value = BL.GetDataValue(Me.CtlInfo)
            If ComboBox.ActiveRow IsNot Nothing Then
                If ComboBox.Value.ConvertToString.IsEmpty = True Then
                    SetDefaultValue()
                End If
                ' Records the loaded row so closing the list without choosing another row writes
                ' nothing.
                _oldIndex = ComboBox.ActiveRow.Index
            Else
                ' No matching row: the text is cleared before the default option is tried.
                ComboBox.Text = String.Empty
                SetDefaultValue()
            End If
            ' Text-change saves start only after the first data load.
            AddHandler ComboBox.TextChanged, AddressOf Me.ComboBox_TextChanged
        Catch ex As Exception
            Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
        End Try
    End Sub

    Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
        ComboBox.Text = ""
    End Sub

    Private Sub Cmb1AfterCloseUp(sender As Object, e As EventArgs) Handles ComboBox.AfterCloseUp
        SaveChange()
    End Sub

    Private Sub SaveChange()
        Dim errMsg As String = Nothing
        Try
            If ComboBox.ActiveRow IsNot Nothing Then
                Dim activeIndex As Integer = ComboBox.ActiveRow.Index
                If activeIndex <> _oldIndex Then
                    ' The row is taken from the DataView by the combo's row index, which relies on
                    ' the view being the bound source.
                    Dim caveRow As DataRow = _dataView.Item(activeIndex).Row
                    Me.KarteiBL.SetTableDataValue(CtlInfo, caveRow, errMsg)
                    _oldIndex = activeIndex
                    ' A non-empty message from the write is shown as information, not as an error.
                    If errMsg IsNot Nothing AndAlso errMsg <> "" Then CynoDor.Win.Dialogs.MessageBox.ShowInfo(errMsg)
                    ' With auto-apply configured, every accepted change is applied at once.
                    If _autoApply Then Me.KarteiBL.ApplyData()
                End If
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
            ' After an error the control reloads the stored value, so it shows what was persisted
            ' rather than the rejected selection. A reload that fails again is shown, not repeated.
            If Not _reloadingAfterError Then
                _reloadingAfterError = True
                Try
                    InitializeData()
                Catch exReload As Exception
                    ApplicationInfoDev.GetInfo.Message.Show(exReload)
                Finally
                    _reloadingAfterError = False
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The editable combo gets its list rebuilt on the first entry only; read-only controls keep
    ''' the list built at construction.
    ''' </summary>
    Private Sub DropTableEnter(sender As Object, e As EventArgs) Handles Me.Enter
        Try
            If ComboBox.ReadOnly Then Exit Sub

            If _listComplete = False Then
                InitializeList(False)
                ' Set after the rebuild, so that call still passes False and later rebuilds pass
                ' True.
                _listComplete = True
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub ComboBoxBeforeDropDown(sender As Object, e As CancelEventArgs) Handles ComboBox.BeforeDropDown
        Try
            If ComboBox.ActiveRow IsNot Nothing Then
                ' Snapshot before the list opens, so AfterCloseUp saves only if the user picked a
                ' different row.
                _oldIndex = ComboBox.ActiveRow.Index
            Else
                _oldIndex = -1
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reapplies the same read-only styling as InitializeControl when the base changes state.
    ''' </summary>
    Private Sub SetIsReadOnly(value As Boolean) Handles MyBase.SetReadOnly
        Me.ComboBox.ReadOnly = value
        Me.ComboBox.Appearance.BackColor = GetBgColor(Me.ComboBox.ReadOnly)
        ComboBox.CreationFilter = If(value, New NoDropDownButtonCreationFilter, Nothing)
    End Sub

    Private Sub ComboBox_InitializeLayout(sender As Object, e As UltraWinGrid.InitializeLayoutEventArgs) Handles ComboBox.InitializeLayout
        '*** Problem: Bei Spalten mit Reststrings "0" erschien das letzte Dropfeldelement beim aufgeklappten Dropfeld nur angerissen (nur 1/3 der Höhe),
        '*** weil die Spaltenbreite auf 0 geschrumpft wurde. Deshalb wird die Breite der sichtbaren Spalten an die sichtbaren Zeilen angepasst.
        '*** DevInfo: 0000963: Höhe von UltraCombo richtig berechnen
        For Each col As UltraWinGrid.UltraGridColumn In e.Layout.Bands(0).Columns
            ' Hidden columns are skipped so they stay out of the auto-sizing.
            If col.Hidden Then Continue For
            col.PerformAutoResize(UltraWinGrid.PerformAutoSizeType.VisibleRows)
        Next
    End Sub

    ''' <summary>
    ''' Attached by hand in InitializeData rather than by Handles, so it can be detached during
    ''' loads.
    ''' </summary>
    Private Sub ComboBox_TextChanged(sender As Object, e As EventArgs)
        If _initializingComboboxList Then Exit Sub
        SaveChange()
    End Sub

End Class

''' <summary>
''' A creation filter that removes the drop-down button from a combo editor and gives the freed
''' space to the text area.
''' </summary>
Public Class NoDropDownButtonCreationFilter
    Implements Infragistics.Win.IUIElementCreationFilter

    Private Sub AfterCreateChildElements(parent As Infragistics.Win.UIElement) Implements Infragistics.Win.IUIElementCreationFilter.AfterCreateChildElements
        Dim editorUiElt As Infragistics.Win.EditorWithComboUIElement = TryCast(parent, Infragistics.Win.EditorWithComboUIElement)
        If editorUiElt IsNot Nothing Then

            ' Both elements are looked up by type among the editor's descendants.
            Dim comboDropDownBtnElt As Infragistics.Win.DropDownButtonUIElement = TryCast(editorUiElt.GetDescendant(GetType(Infragistics.Win.DropDownButtonUIElement)), Infragistics.Win.DropDownButtonUIElement)
            Dim editorElt As Infragistics.Win.EditorWithTextUIElement = TryCast(editorUiElt.GetDescendant(GetType(Infragistics.Win.EditorWithTextUIElement)), Infragistics.Win.EditorWithTextUIElement)
            ' The button is removed only if it is a direct child of the editor element.
            If comboDropDownBtnElt IsNot Nothing AndAlso _
               editorUiElt.ChildElements.Contains(comboDropDownBtnElt) Then
                editorUiElt.ChildElements.Remove(comboDropDownBtnElt)

                ' Make sure the EditorWithText is resized to take up the
                ' resulting free space after removing the drop-down button
                '
                If editorElt IsNot Nothing Then
                    editorElt.Rect = editorUiElt.RectInsideBorders
                End If
            End If
        End If
    End Sub

    Private Function BeforeCreateChildElements(parent As Infragistics.Win.UIElement) As Boolean Implements Infragistics.Win.IUIElementCreationFilter.BeforeCreateChildElements
        ' Returning False lets the default child elements be created, so the removal happens after
        ' creation.
        Return False
    End Function
End Class
End Namespace
