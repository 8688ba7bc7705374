' Wraps an Infragistics UltraGrid bound to a DataTable and turns user gestures (keys, mouse
' clicks, context-menu items, the add button) into events that carry the row's list index and its
' underlying DataRow, leaving the actual add, edit and delete work to subscribers. The new, edit
' and delete flags live in fields and are pushed to the menu items, the add button and the grid
' overrides by InitVisibleLayout whenever they change. On each layout pass, GridInitializeLayout
' uses ColumnsList to choose which columns show and in what order and caption, then applies the
' sort indicator, number formats, active-row appearance, font and remembered widths. Column widths
' go into the key/value store through RememberColSize and are only read back on the next layout
' pass, so they must be saved before the layout is built again.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports CynoDor.Win.Fehler

Namespace Controls
Public Class BaseGrid

    ''' <summary>
    ''' Describes one column for ColumnsList; Alias falls back to Name whenever no non-empty alias
    ''' was set, and Alias is what becomes the header caption.
    ''' </summary>
    Public Class Column
        Public Property Name As String
        Public Property Format As String
        Public Property [Alias] As String
            Get
                If _alias.IsNotEmpty Then Return _alias
                Return Name
            End Get
            Set(value As String)
                _alias = value
            End Set
        End Property
        Private _alias As String
    End Class
    ''' <summary>
    ''' Together with ColIco, names a column that GridInitializeLayout never hides when it hides
    ''' everything not listed in ColumnsList.
    ''' </summary>
    Private Const ColDummy As String = "_dummy1"
    Private Const ColIco As String = "Ico"
    Public Event AddEvent(ctlSelectionName As String)
    ''' <summary>
    ''' columnKey is the last remembered active column key, so it can be "" after a mouse down
    ''' outside any cell, or Nothing if no key was ever recorded.
    ''' </summary>
    Public Event RowEditEvent(index As Integer, columnKey As String, ctlSelectionName As String, currentRow As DataRow)
    Public Event RowDeleteEvent(index As Integer, currentRow As DataRow)
    Public Event RowSelectedEvent(index As Integer, ctlIsActive As Boolean, currentRow As DataRow)
    Public Event ClickCellButton(sender As Object, e As CellEventArgs)
    Public Event AfterRowSelect(aktiveRow As UltraGridRow)
    ''' <summary>
    ''' Both arguments are ByRef so subscribers can replace them; they start as a clone of the
    ''' layout appearance and SystemColors.Window.
    ''' </summary>
    Public Event InitializeLayoutActiveRow(ByRef activeRowApp As Infragistics.Win.Appearance,
                                           ByRef activeRowBackColor As Drawing.Color)
    ''' <summary>
    ''' Reset to "" on each mouse down and refilled from the active cell; RaiseEditEvent reuses the
    ''' old value when no cell is active.
    ''' </summary>
    Private _activeColumnKey As String
    ''' <summary>
    ''' Set only when the last mouse down hit a data row; GridDoubleClick uses it so double-clicking
    ''' a header or empty space raises no edit.
    ''' </summary>
    Private _mouseOverRow As Boolean
    Private _grdFont As Font
    Private _grdForeColor As Color
    ''' <summary>
    ''' Backing store for SaveValue/GetValue; column widths are kept here under "COL" plus the
    ''' column key.
    ''' </summary>
    Private _values As New Hashtable
    Private _reSelectSameRowOnClick As Boolean
    ''' <summary>
    ''' Column whose integer cell value identifies a row for ActivateRow.
    ''' </summary>
    Private _HiddenColName As String
    Private _allowNew As Boolean = True
    Private _allowDelete As Boolean = True
    Private _allowEdit As Boolean = True
    Private _ColumnsList As List(Of Column)
    Private _AktIndex As Integer
    Private _sortIndicator As SortIndicator
    Private _sortColKey As String
    ''' <summary>
    ''' An empty list means no cell can enter edit mode (see the EditableCols setter and
    ''' GridBeforeEnterEditMode).
    ''' </summary>
    Private _editableCols As New List(Of String)

    ''' <summary>
    ''' Leaves _grdFont as Nothing and skips InitDockStyle; GridInitializeLayout still assigns both
    ''' font and fore color unconditionally.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(grdFont As Font, grdForeColor As Color)
        _grdFont = grdFont
        _grdForeColor = grdForeColor
        ' This call is required by the designer.
        InitializeComponent()
        ' Runs after InitializeComponent because Grid and ButtonAdd only exist from that point.
        InitDockStyle()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Fills the grid only if this control already fills its parent, and overlays the add button 2
    ''' pixels inside the grid's top-left corner.
    ''' </summary>
    Private Sub InitDockStyle()
        If Me.Dock = DockStyle.Fill Then Grid.Dock = DockStyle.Fill
        ButtonAdd.Left = Grid.Left + 2
        ButtonAdd.Top = Grid.Top + 2
    End Sub

    Public Overridable Sub InitCtlLayout(hideNew As Boolean, hideDelete As Boolean, hideEdit As Boolean,
                                         Optional reSelectSameRowOnClick As Boolean = True)
        ' The flags are stored inverted: hideNew = True gives _allowNew = False.
        _allowNew = Not hideNew
        _allowEdit = Not hideEdit
        _allowDelete = Not hideDelete
        _reSelectSameRowOnClick = reSelectSameRowOnClick
        InitVisibleLayout()
    End Sub

    ''' <summary>
    ''' AllowEdit only toggles the menu item; whether cells can actually be edited is decided by
    ''' EditableCols instead.
    ''' </summary>
    Private Sub InitVisibleLayout()
        TsmNew.Visible = _allowNew
        ButtonAdd.Visible = _allowNew
        If _allowNew = False Then
            Grid.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Else
            Grid.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
        End If

        TsmEdit.Visible = _allowEdit

        TsmDelete.Visible = _allowDelete
        If _allowDelete Then
            Grid.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[True]
        Else
            Grid.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        End If
    End Sub

    ''' <summary>
    ''' Unlike the private overload, this sets the control's own Dock rather than the grid's.
    ''' </summary>
    Public Sub InitDockStyle(fill As Boolean)
        If fill Then Me.Dock = DockStyle.Fill
        ButtonAdd.Left = Grid.Left + 2
        ButtonAdd.Top = Grid.Top + 2
    End Sub

    Public Sub InitGridMask(colName As String, maskFormatString As String)
        ' The format is cleared so the input mask alone decides the display, with literal
        ' characters shown through IncludeLiterals.
        Grid.DisplayLayout.Bands(0).Columns(colName).Format = ""
        Grid.DisplayLayout.Bands(0).Columns(colName).MaskInput = maskFormatString
        Grid.DisplayLayout.Bands(0).Columns(colName).MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiterals
    End Sub


    Public Property HiddenColName As String
        Get
            Return _HiddenColName
        End Get

        Set(value As String)
            _HiddenColName = value
        End Set
    End Property

    Public ReadOnly Property ColNameDummy As String
        Get
            Return ColDummy
        End Get
    End Property

    Public ReadOnly Property ColNameIcon As String
        Get
            Return ColIco
        End Get
    End Property

    Public Property AllowNew As Boolean
        Get
            Return _allowNew
        End Get

        Set(value As Boolean)
            _allowNew = value
            InitVisibleLayout()
        End Set
    End Property

    Public Property AllowDelete As Boolean
        Get
            Return _allowDelete
        End Get

        Set(value As Boolean)
            _allowDelete = value
            InitVisibleLayout()
        End Set
    End Property

    Public Property AllowEdit As Boolean
        Get
            Return _allowEdit
        End Get

        Set(value As Boolean)
            _allowEdit = value
            InitVisibleLayout()
        End Set
    End Property

    ''' <summary>
    ''' When Nothing, GridInitializeLayout leaves column visibility, order and captions as the grid
    ''' produced them.
    ''' </summary>
    Public Property ColumnsList() As List(Of Column)
        Get
            Return _ColumnsList
        End Get

        Set(value As List(Of Column))
            _ColumnsList = value
        End Set
    End Property

    Public Property AktIndex As Integer
        Get
            Return _AktIndex
        End Get

        Set(value As Integer)
            _AktIndex = value
        End Set
    End Property

    Public Property SortIndicator As SortIndicator
        Get
            Return _sortIndicator
        End Get

        Set(value As SortIndicator)
            ' Assigning the current value does nothing; any other value is applied to the grid
            ' straight away.
            If _sortIndicator = value Then Exit Property
            _sortIndicator = value
            SetSortIndicator()
        End Set
    End Property

    Public Property SortColKey As String
        Get
            Return _sortColKey
        End Get

        Set(value As String)
            If _sortColKey = value Then Exit Property
            _sortColKey = value
            SetSortIndicator()
        End Set
    End Property

    Public Property DataSource As DataTable
        Get
            Return Grid.DataSource
        End Get

        Set(value As DataTable)
            ' Assigning a new table makes the grid rebuild its layout, which runs
            ' GridInitializeLayout again.
            Grid.DataSource = value
        End Set
    End Property

    Public Property EditableCols As List(Of String)
        Get
            Return _editableCols
        End Get

        Set(value As List(Of String))
            ' A Nothing list throws at Count; an empty list switches off cell updates for the
            ' whole grid.
            If value.Count = 0 Then
                Grid.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
            Else
                Grid.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
            End If
            _editableCols = value
        End Set
    End Property

    ''' <summary>
    ''' Records the user's sort choice; for each column whose indicator is not None the fields are
    ''' overwritten, so when several columns are sorted the last one in band order wins.
    ''' </summary>
    Private Sub GridAfterSortChange(sender As Object, e As BandEventArgs) Handles Grid.AfterSortChange
        Try
            For Each col As UltraGridColumn In e.Band.Columns
                If col.SortIndicator = SortIndicator.None Then Continue For
                ' Writes the fields directly rather than through the properties, so the sort the
                ' grid just applied is not pushed back to it.
                _sortIndicator = col.SortIndicator
                _sortColKey = col.Key
            Next
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub GridBeforeRowsDeleted(sender As Object, e As BeforeRowsDeletedEventArgs) _
        Handles Grid.BeforeRowsDeleted
        Try
            ' Suppresses the grid's own delete confirmation, so any prompt is up to whoever
            ' handles the deletion.
            e.DisplayPromptMsg = False
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub GridKeyDown(sender As Object, e As KeyEventArgs) Handles Grid.KeyDown
        Try
            ' Keys.Enter and Keys.Return are the same key, so Enter and Space raise the edit
            ' event.
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Or e.KeyCode = Keys.Space Then
                RaiseEditEvent()
            ElseIf e.KeyCode = Keys.Delete Then
                DeleteRow()
                ' Marks the key handled so the grid does not process it further; a row only
                ' disappears if a RowDeleteEvent subscriber removes it.
                e.Handled = True
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raises RowEditEvent for the active row with the DataSource table's name; if no cell is
    ''' active, the key remembered by the last mouse down is passed instead.
    ''' </summary>
    Private Sub RaiseEditEvent()
        Try
            If Not Grid.ActiveRow Is Nothing Then
                Dim table As DataTable = Grid.DataSource
                If Not Grid.ActiveCell Is Nothing Then
                    _activeColumnKey = Grid.ActiveCell.Column.Key
                End If
                RaiseEvent RowEditEvent(Grid.ActiveRow.ListIndex, _activeColumnKey, table.TableName, DataRowFromUltraGridRow(Grid.ActiveRow))
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Edit mode is allowed only when EditableCols is non-empty and contains the active cell's
    ''' column; e.g. with {"Price"}, a cell in column "Name" is forced out of edit mode and the
    ''' entry is cancelled.
    ''' </summary>
    Private Sub GridBeforeEnterEditMode(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles Grid.BeforeEnterEditMode
        Try
            If EditableCols.Count <> 0 Then
                If Not Grid.ActiveCell Is Nothing Then
                    Dim colKey As String = Grid.ActiveCell.Column.Key
                    If EditableCols.Contains(colKey) Then Exit Sub
                End If
            End If
            Grid.PerformAction(UltraGridAction.ExitEditMode)
            e.Cancel = True
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hit-tests the click point; a click on a column header or on an area with no selectable item
    ''' returns early and leaves _mouseOverRow False.
    ''' </summary>
    Private Sub GridMouseDown(sender As Object, e As MouseEventArgs) Handles Grid.MouseDown
        Dim g As UltraGridRow
        Dim elem As UIElement
        Dim blockIfEditMode = False
        Try
            _mouseOverRow = False
            _activeColumnKey = ""
            If Not Grid.ActiveCell Is Nothing Then
                _activeColumnKey = Grid.ActiveCell.Column.Key
            End If

            elem = Grid.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
            'Return if mouse was not over the row
            If elem Is Nothing Or elem.SelectableItem Is Nothing Then Exit Sub
            'Return if mouse was over the headers
            If TypeOf elem.SelectableItem Is Infragistics.Win.UltraWinGrid.ColumnHeader Then Exit Sub

            g = DirectCast(elem.GetContext(GetType(UltraGridRow)), UltraGridRow)
            'Return if mouse was not over a row
            If Not g Is Nothing Then
                _mouseOverRow = True
                ' Focuses this control rather than the grid itself.
                If Not Grid.Focused Then Focus()

                ' When the active cell belongs to an editable column, row activation is skipped.
                If EditableCols.Count <> 0 Then
                    If Not Grid.ActiveCell Is Nothing Then
                        Dim colKey As String = Grid.ActiveCell.Column.Key
                        If EditableCols.Contains(colKey) Then blockIfEditMode = True
                    End If
                End If

                If blockIfEditMode = False Then
                    Select Case e.Button
                        Case MouseButtons.Right
                            ' Right clicks activate the clicked row unless it is already active,
                            ' so context-menu items act on that row.
                            If Grid.ActiveRow Is Nothing OrElse Grid.ActiveRow.ListIndex <> g.ListIndex Then g.Activate()
                        Case Else
                            ' Other buttons activate only when no row is active, or when the
                            ' clicked row is already active and re-selection is on; clicks on a
                            ' different row are left to the grid's own activation.
                            If Grid.ActiveRow Is Nothing OrElse
                                (Grid.ActiveRow.ListIndex = g.ListIndex AndAlso Me._reSelectSameRowOnClick) Then
                                ' Clearing ActiveRow first makes re-activating the same row fire
                                ' AfterRowActivate again, which repeats RowSelectedEvent.
                                Grid.ActiveRow = Nothing
                                g.Activate()
                            End If
                    End Select
                End If
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub GridDoubleClick(sender As Object, e As EventArgs) Handles Grid.DoubleClick
        Try
            If Not _mouseOverRow Then Exit Sub
            RaiseEditEvent()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub GridAfterRowActivate(sender As Object, e As EventArgs) Handles Grid.AfterRowActivate
        Try
            If Not Grid.DataSource Is Nothing AndAlso Not Grid.ActiveRow Is Nothing Then
                ' ContainsFocus tells subscribers whether this control or one of its children held
                ' focus when the row was activated.
                RaiseEvent RowSelectedEvent(Grid.ActiveRow.ListIndex, ContainsFocus, DataRowFromUltraGridRow(Grid.ActiveRow))
                RaiseEvent AfterRowSelect(Grid.ActiveRow)
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub GridInitializeLayout(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) _
        Handles Grid.InitializeLayout
        Try
            If ColumnsList.IsNotNull Then
                ' Hides every column except the dummy and icon columns, so only names listed in
                ' ColumnsList become visible again below.
                For Each col As UltraGridColumn In Grid.DisplayLayout.Bands(0).Columns
                    If col.Key <> ColNameDummy AndAlso col.Key <> ColNameIcon Then col.Hidden = True
                Next

                Dim col_pos As Integer = -1
                For Each col As Column In ColumnsList
                    Dim columnsName As String = col.Name.Trim
                    ' Names starting with a double quote are skipped and take no position.
                    If columnsName.StartsWith("""") Then Continue For
                    If Not Grid.DisplayLayout.Bands(0).Columns.Exists(columnsName) Then
                        Dim tableName = ""
                        If Not Me.DataSource Is Nothing Then
                            tableName = Me.DataSource.TableName
                        End If
                        ' The exception is caught at the end of this handler and shown, which also
                        ' skips the sort, formatting, appearance and width steps that follow.
                        Throw New Exception(
                            String.Format(
                                "Die Spalte [{0}] ist in der Tabelle [{1}] nicht vorhanden.{2}" &
                                "Bitte kontaktieren Sie Ihren Administrator.",
                                columnsName, tableName, Environment.NewLine))
                    Else
                        ' col_pos starts at -1, so for a list {A, "x, B} column A gets position 0
                        ' and B position 1.
                        col_pos += 1
                        With Grid.DisplayLayout.Bands(0).Columns(columnsName)
                            .Hidden = False
                            .Header.VisiblePosition = col_pos
                            .Header.Caption = col.Alias
                        End With
                    End If
                Next
            End If

            ' Runs after visibility is settled, so the fallback to the first visible column in
            ' SetSortIndicator sees the final set.
            SetSortIndicator()

            If (e.Layout.Bands(0).Columns.Exists("RowID")) Then e.Layout.Bands(0).Columns("Rowid").Hidden = True

            ' Autosizes each visible column to its visible rows; integer, double and decimal
            ' columns are right-aligned and get thousands grouping with up to ten decimals, e.g.
            ' 1234.5 shows as 1,234.5 with comma grouping.
            For Each col As UltraGridColumn In e.Layout.Bands(0).Columns
                If col.Hidden Then Continue For
                col.PerformAutoResize(PerformAutoSizeType.VisibleRows)
                Select Case col.DataType.Name
                    Case "Int16", "Int32", "Integer", "Double", "Decimal"
                        col.CellAppearance.TextHAlign = HAlign.Right
                        col.Format = "####,####,####,###0.##########"
                    Case "DateTime"
                        col.CellAppearance.TextHAlign = HAlign.Right
                End Select
            Next

            ' A clone is handed out so a subscriber's changes do not alter the layout's main
            ' appearance; the returned back color is applied after the appearance is set.
            Dim lApp As Infragistics.Win.Appearance = e.Layout.Appearance.Clone
            Dim rowBackColor As Drawing.Color = SystemColors.Window
            RaiseEvent InitializeLayoutActiveRow(lApp, rowBackColor)
            e.Layout.Override.ActiveRowAppearance = lApp
            Grid.DisplayLayout.Override.ActiveRowAppearance.BackColor = rowBackColor

            Grid.Font = _grdFont
            e.Layout.Appearance.ForeColor = _grdForeColor
            e.Layout.Override.MinRowHeight = 5
            ' Row height follows the font, e.g. a 13-pixel font gives 18-pixel default rows.
            e.Layout.Override.DefaultRowHeight = Grid.Font.Height + 5

            For Each col As UltraGridColumn In e.Layout.Bands(0).Columns
                If col.Hidden Then Continue For

                ' CInt(Nothing) is 0, so columns with no saved width keep their autosized width.
                Dim aktwidth As Integer = CInt(GetValue("COL" & col.Key))
                If aktwidth <> 0 Then
                    Grid.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
                    col.Width = aktwidth
                End If
            Next
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The menu items and the add button route through the same private methods as the keys, so the
    ''' permission checks apply to them too.
    ''' </summary>
    Private Sub TsmNewClick(sender As Object, e As EventArgs) Handles TsmNew.Click
        Try
            AddNewRow()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub TsmEditClick(sender As Object, e As EventArgs) Handles TsmEdit.Click
        Try
            RaiseEditEvent()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub TsmDeleteClick(sender As Object, e As EventArgs) Handles TsmDelete.Click
        Try
            DeleteRow()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub PictureButtonClick(sender As Object, e As EventArgs) Handles ButtonAdd.Click
        Try
            AddNewRow()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub GridClickCellButton(sender As Object, e As CellEventArgs) Handles Grid.ClickCellButton
        ' Forwarded unchanged to subscribers.
        RaiseEvent ClickCellButton(sender, e)
    End Sub

    Private Sub DeleteRow()
        ' Only raises RowDeleteEvent; the grid row itself is left alone here.
        If Not AllowDelete Then Exit Sub
        If Not Grid.ActiveRow Is Nothing Then
            RaiseEvent RowDeleteEvent(Grid.ActiveRow.ListIndex, DataRowFromUltraGridRow(Grid.ActiveRow))
        End If
    End Sub

    Private Sub AddNewRow()
        ' Throws when DataSource is Nothing; the calling handlers catch that and show the message.
        If Not AllowNew Then Exit Sub
        RaiseEvent AddEvent(DataSource.TableName)
    End Sub

    Public Sub InitSortIndicator(colName As String, sort As SortIndicator)
        ' Acts only while no sort indicator has been set yet, and then always applies Ascending.
        If SortIndicator <> 0 Then Exit Sub
        If Not colName Is Nothing Then SortColKey = colName
        SortIndicator = SortIndicator.Ascending
        ' Moves the sort column to the second visible position; with no sort key, the first
        ' visible column (as in SetSortIndicator).
        Dim colKey As String = SortColKey
        If colKey Is Nothing Then
            For Each col As UltraGridColumn In Grid.DisplayLayout.Bands(0).Columns()
                If col.Hidden Then Continue For
                colKey = col.Key
                Exit For
            Next
        End If
        If Not colKey Is Nothing Then Grid.DisplayLayout.Bands(0).Columns(colKey).Header.VisiblePosition = 1
    End Sub

    Private Sub SetSortIndicator()
        SetSortIndicator(_sortIndicator)
    End Sub

    ''' <summary>
    ''' Applies the indicator to _sortColKey or, when that is Nothing, to the first non-hidden
    ''' column in band order; if every column is hidden nothing changes.
    ''' </summary>
    Private Sub SetSortIndicator(sort As SortIndicator)
        Dim colKey As String
        colKey = _sortColKey
        If colKey Is Nothing Then
            For Each col As UltraGridColumn In Grid.DisplayLayout.Bands(0).Columns()
                If col.Hidden Then Continue For
                colKey = col.Key
                Exit For
            Next
        End If
        If Not colKey Is Nothing Then
            Grid.DisplayLayout.Bands(0).Columns(colKey).SortIndicator = sort
        End If
    End Sub

    ''' <summary>
    ''' Scans the top-level rows for the first whose HiddenColName cell equals rowId; with no
    ''' HiddenColName set nothing is activated, and a cell that CInt cannot convert throws.
    ''' </summary>
    Public Sub ActivateRow(rowId As Integer)
        Dim row As UltraGridRow
        For Each row In Grid.Rows
            If Not HiddenColName Is Nothing Then
                If CInt(row.Cells(HiddenColName).Value) = rowId Then
                    row.Activate()
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores the width of each visible column so that the next layout pass restores it.
    ''' </summary>
    Public Sub RememberColSize()
        For Each col As UltraGridColumn In Grid.DisplayLayout.Bands(0).Columns
            If col.Hidden Then Continue For
            SaveValue("COL" & col.Key, col.Width)
        Next
    End Sub

    Public Sub SaveValue(key As String, value As Object)
        ' Removing first lets an existing key be overwritten instead of making Hashtable.Add
        ' throw.
        If _values.ContainsKey(key) Then
            _values.Remove(key)
        End If
        _values.Add(key, value)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown key, which callers such as GridInitializeLayout turn into 0.
    ''' </summary>
    Public Function GetValue(key As String) As Object
        If _values.ContainsKey(key) Then Return _values.Item(key)
        Return Nothing
    End Function

    ''' <summary>
    ''' Expects the grid to be bound to a DataTable, so each row's ListObject is a DataRowView; a
    ''' Nothing row yields Nothing.
    ''' </summary>
    Private Function DataRowFromUltraGridRow(ugRow As UltraGridRow) As DataRow
        If ugRow.IsNull Then Return Nothing
        Return DirectCast(ugRow.ListObject, DataRowView).Row
    End Function

End Class
End Namespace
