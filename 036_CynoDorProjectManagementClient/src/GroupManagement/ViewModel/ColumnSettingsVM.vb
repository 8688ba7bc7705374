' Backs a column-settings editor for one selected table. It exposes the table's columns as a
' collection sorted by SequenceNumber and lets the user reorder them with up/down commands or drag
' and drop. It also offers three tri-state "select all" properties for the search dialog, file
' card and query inclusion flags. Setting SelectedTable discards the cached list, and the next
' read of ColumnList rebuilds it through RefreshColumnList, which also attaches the current-item
' handler that refreshes the up/down commands. Every reorder goes through MoveItem, which
' renumbers SequenceNumber before moving the item. The check command writes a text protocol file
' and raises UserInfo, which this class handles itself to offer opening that file.
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.Windows
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input

Namespace GroupManagement.ViewModel

    ''' <summary>
    ''' Implements IDropTarget so the column list can act as a drop target for reordering: DragOver
    ''' decides whether a drop is accepted and Drop performs the move.
    ''' </summary>
    Public Class ColumnSettingsVM
        Inherits ViewModelBase
        Implements IDropTarget

#Region "Class Members"

        ''' <summary>
        ''' Raised by MoveItem before any SequenceNumber or position changes, so subscribers hear it
        ''' ahead of every up, down or drop move.
        ''' </summary>
        Public Event CancelEdit()
        ''' <summary>
        ''' Raised only after a check that produced a protocol. UserInfoHandle in this same class
        ''' handles it by showing the dialog and opening the protocol on Yes.
        ''' </summary>
        Public Event UserInfo(p1 As String, p2 As String, messageBoxButton As TaskDialog.TaskDialogButtons,
                              messageBoxImage As TaskDialog.TaskDialogIcon)

        ''' <summary>
        ''' True while RefreshColumnList rebuilds the list. The SetCheckstates methods then leave
        ''' every column flag untouched, so publishing the aggregate state cannot overwrite the
        ''' stored flags.
        ''' </summary>
        Private _isInitial As Boolean
        Private _upCommand As ViewModelCommand(Of ColumnSettingsVM)
        Private _downCommand As ViewModelCommand(Of ColumnSettingsVM)
        Private _checkColumnsCommand As ViewModelCommand(Of ColumnSettingsVM)
        Private _changeColumnsCommand As ViewModelCommand(Of ColumnSettingsVM)
        Private _resetOrderCommand As ViewModelCommand(Of ColumnSettingsVM)
        Private _selectedTable As TableTreeViewItem
        Private _isReadonlyControl As Boolean
        Private _hasModify As Boolean
        Private _columnList As ObservableCollection(Of ColumnInfoVI)
        ''' <summary>
        ''' Default collection view of _columnList, sorted by SequenceNumber. Its CurrentPosition
        ''' drives the up/down commands and MoveItem.
        ''' </summary>
        Private _columnListView As ICollectionView
        ''' <summary>
        ''' The lines of the last check protocol. ExecuteCheckColumnsCommand sets it and
        ''' WriteProtocol writes it.
        ''' </summary>
        Private _CheckProtocolList As List(Of String)
        ''' <summary>
        ''' File written by WriteProtocol. GetProtocol opens it, so a protocol must have been
        ''' written first.
        ''' </summary>
        Private _CheckProtocolPath As String
        ''' <summary>
        ''' Separator written after the table heading and at the end of each protocol.
        ''' </summary>
        Private Const LineSeperator As String = "------------------------------------------------------------"


#End Region

#Region "Konstruktor"

        Public Sub New()
            _isReadonlyControl = False
            _hasModify = False
        End Sub

#End Region

#Region "Public Commands"

        ''' <summary>
        ''' Each command is created on first access and then cached. UpdateButtons can only
        ''' invalidate commands that already exist.
        ''' </summary>
        Public ReadOnly Property DownCommand As ICommand
            Get
                If _downCommand.IsNull Then _downCommand = New ViewModelCommand(Of ColumnSettingsVM) _
                    (Me, Function() DownCanExecute(), Sub() DownExecute())
                Return _downCommand
            End Get
        End Property

        Public ReadOnly Property UpCommand As ICommand
            Get
                If _upCommand.IsNull Then _upCommand = New ViewModelCommand(Of ColumnSettingsVM) _
                    (Me, Function() UpCanExecute(), Sub() UpExecute())
                Return _upCommand
            End Get
        End Property

        Public ReadOnly Property CheckColumnsCommand As ICommand
            Get
                If _checkColumnsCommand.IsNull Then _checkColumnsCommand = New ViewModelCommand(Of ColumnSettingsVM) _
                    (Me, Function() CheckCanExecute(), Sub() ExecuteCheckColumnsCommand())
                Return _checkColumnsCommand
            End Get
        End Property

        ''' <summary>
        ''' Shares CheckCanExecute with the check command, so it is enabled only when a table is
        ''' selected and that table exists.
        ''' </summary>
        Public ReadOnly Property ChangeColumnsCommand As ICommand
            Get
                If _changeColumnsCommand.IsNull Then _changeColumnsCommand = New ViewModelCommand(Of ColumnSettingsVM) _
                    (Me, Function() CheckCanExecute(), Sub() ExecuteChangeColumnsCommand())
                Return _changeColumnsCommand
            End Get
        End Property

        Public ReadOnly Property ResetOrderCommand As ICommand
            Get
                If _resetOrderCommand.IsNull Then _resetOrderCommand = New ViewModelCommand(Of ColumnSettingsVM) _
                    (Me, Function() ResetOrderCanExecute(), Sub() ExecuteResetOrderCommand())
                Return _resetOrderCommand
            End Get
        End Property

#End Region

#Region "Public Properties"

        Public Property SelectedTable As TableTreeViewItem
            Get
                Return _selectedTable
            End Get
            Set(value As TableTreeViewItem)
                ' The value is dereferenced at once, so a table must be passed. OldTableName
                ' records the name at selection time, and a missing Hide flag defaults to False.
                _selectedTable = value
                _selectedTable.OldTableName = _selectedTable.Name
                If _selectedTable.Table.Hide.HasValue = False Then _selectedTable.Table.Hide = False

                ' Clearing the cache makes the next ColumnList read call RefreshColumnList for the
                ' new table. The notifications below make bindings perform that read.
                _columnList = Nothing
                RaisePropertyChanged(Function() ColumnList)
                RaisePropertyChanged(Function() IsVisibleIsIncluded)
                RaisePropertyChanged(Function() AggregatedIsForFileCard)
                RaisePropertyChanged(Function() AggregatedIsForSearchDialog)
                RaisePropertyChanged(Function() AggregatedIsIncluded)
                RaisePropertyChanged(Function() SelectedTable)
            End Set
        End Property

        Public Property IsReadonlyControl As Boolean
            Get
                Return _isReadonlyControl
            End Get
            Set
                _isReadonlyControl = Value
                ' Switching to read-only also discards the modify flag. Switching back does not
                ' restore it.
                If IsReadonlyControl Then _hasModify = False
                RaisePropertyChanged(Function() IsReadonlyControl)
                RaisePropertyChanged(Function() HasModify)
            End Set
        End Property

        Public Property HasModify As Boolean
            Get
                Return _hasModify
            End Get
            Set
                ' While read-only, an attempt to set True is stored as False.
                If IsReadonlyControl Then Value = False
                _hasModify = Value
                RaisePropertyChanged(Function() HasModify)
            End Set
        End Property

        Public ReadOnly Property ColumnList As ObservableCollection(Of ColumnInfoVI)
            Get
                ' The list is built lazily on first read after SelectedTable changes.
                If IsNothing(_columnList) Then
                    RefreshColumnList()
                End If

                Return _columnList
            End Get
        End Property


        Public Property AggregatedIsForSearchDialog As Boolean?
            Get
                ' Unlike the other two aggregates, this returns Nothing without building the list
                ' when no list is cached yet.
                If _columnList.IsNull Then
                    Return Nothing
                End If

                Dim trueCount = ColumnList.Where(Function(c) c.IsForSearchDialog).Count()

                ' Case 0 is tested first, so an empty list reports False, not True. Example: 5
                ' columns with 2 flagged give Nothing (indeterminate), and 5 of 5 give True.
                Select Case trueCount
                    Case 0
                        Return False
                    Case ColumnList.Count
                        Return True
                    Case Else
                        Return Nothing
                End Select
            End Get

            Set(value As Boolean?)
                ' Nothing and False both clear every column's flag. True sets it only on eligible
                ' columns, so the re-read after the notification can still be Nothing.
                SetCheckstatesSearch(value)
                RaisePropertyChanged(Function() AggregatedIsForSearchDialog)
            End Set
        End Property

        Public Property AggregatedIsForFileCard As Boolean?
            Get
                ' Reading ColumnList here builds the list on demand if it is not cached.
                Dim trueCount = ColumnList.Where(Function(c) c.IsForFileCard).Count()

                Select Case trueCount
                    Case 0
                        Return False
                    Case ColumnList.Count
                        Return True
                    Case Else
                        Return Nothing
                End Select
            End Get

            Set(value As Boolean?)
                SetCheckstatesFilecard(value)
                RaisePropertyChanged(Function() AggregatedIsForFileCard)
            End Set
        End Property

        Public Property AggregatedIsIncluded As Boolean?
            Get
                Dim trueCount = ColumnList.Where(Function(c) c.IsIncludedInQuery).Count()

                Select Case trueCount
                    Case 0
                        Return False
                    Case ColumnList.Count
                        Return True
                    Case Else
                        Return Nothing
                End Select
            End Get

            Set(value As Boolean?)
                SetCheckstatesExclude(value)
                RaisePropertyChanged(Function() AggregatedIsIncluded)
            End Set
        End Property

        Public ReadOnly Property IsVisibleIsIncluded As Boolean
            Get
                ' True only for a selected table whose Table reports IsDatabase. Otherwise the
                ' inclusion option is hidden.
                Return _
                    SelectedTable.IsNotNull AndAlso SelectedTable.Table.IsNotNull AndAlso SelectedTable.Table.IsDatabase()
            End Get
        End Property

        Private ReadOnly Property CurrentColumn As ColumnInfoVI
            Get
                ' Nothing when the view has no current item.
                Return CType(_columnListView.CurrentItem, ColumnInfoVI)
            End Get
        End Property
#End Region

#Region "Private Methoden"

        Private Sub CheckAllFilecards()
            ' Only columns passing IsColumnForFilecard are checked, whereas unchecking clears
            ' every column.
            For Each column1 In ColumnList.Where(Function(c) c.IsColumnForFilecard())
                column1.IsForFileCard = True
            Next
        End Sub

        Private Sub UncheckAllFilecards()
            For Each column1 In ColumnList
                column1.IsForFileCard = False
            Next
        End Sub

        Private Sub CheckAllSearch()
            For Each column1 In ColumnList.Where(Function(c) c.IsColumnForSearchDialog())
                column1.IsForSearchDialog = True
            Next
        End Sub

        Private Sub UncheckAllSearch()
            For Each column1 In ColumnList
                column1.IsForSearchDialog = False
            Next
        End Sub

        Private Sub CheckAllIncludes()
            For Each column1 In ColumnList.Where(Function(c) c.IsAnIncludedInQueryColumn())
                column1.IsIncludedInQuery = True
            Next
        End Sub

        Private Sub UncheckAllIncludes()
            For Each column1 In ColumnList
                column1.IsIncludedInQuery = False
            Next
        End Sub

        ''' <summary>
        ''' Copies the view model's HasModify onto each column. It is called after each rebuild, a
        ''' successful check and a successful reset.
        ''' </summary>
        Private Sub SetColumnHasModify()
            For Each column In ColumnList
                column.HasModify = HasModify
            Next
        End Sub
        Private Sub RefreshColumnList()
            ' _isInitial stays true until the end, so the Set*SelectedState calls below only
            ' publish aggregate values and leave the column flags as loaded.
            _isInitial = True

            ' Without a selected table an empty collection is used, so _columnList is never
            ' Nothing after this runs.
            _columnList = If(_selectedTable.IsNull(), New ObservableCollection(Of ColumnInfoVI), _
                             SelectedTable.ColumnData)

            ' The old handler is detached first. Otherwise repeated refreshes would each add
            ' another CurrentChanged subscription.
            If _columnListView IsNot Nothing Then RemoveHandler _columnListView.CurrentChanged, AddressOf OnCurrentColumnChanged
            ' GetDefaultView returns the same view for the same collection, hence the Contains
            ' check before adding the sort.
            _columnListView = CollectionViewSource.GetDefaultView(_columnList)
            Dim sequenceSort As New SortDescription("SequenceNumber", ListSortDirection.Ascending)
            If Not _columnListView.SortDescriptions.Contains(sequenceSort) Then _columnListView.SortDescriptions.Add(sequenceSort)
            AddHandler _columnListView.CurrentChanged, AddressOf OnCurrentColumnChanged
            ' Selecting the first item raises CurrentChanged, which refreshes the up/down buttons.
            _columnListView.MoveCurrentToFirst()

            SetSearchSelectedState()
            SetFileCardSelectedState()
            SetIncludeSelectedState()
            SetColumnHasModify()
            _isInitial = False
        End Sub

        Private Sub UpdateButtons()
            ' Only Up and Down depend on the current position. Commands never requested yet are
            ' skipped.
            If _upCommand IsNot Nothing Then _upCommand.Invalidate()
            If _downCommand IsNot Nothing Then _downCommand.Invalidate()
        End Sub

        ''' <summary>
        ''' Same counting as the getter, but it assigns through the property. With _isInitial set,
        ''' the setter leaves the columns unchanged and only raises PropertyChanged. An empty list
        ''' takes the False branch because the first test needs a count above 0.
        ''' </summary>
        Private Sub SetSearchSelectedState()
            Dim trueCount = ColumnList.Where(Function(c) c.IsForSearchDialog).Count()

            If trueCount > 0 AndAlso trueCount < ColumnList.Count Then
                AggregatedIsForSearchDialog = Nothing
            ElseIf trueCount = 0 Then
                AggregatedIsForSearchDialog = False
            ElseIf trueCount = ColumnList.Count Then
                AggregatedIsForSearchDialog = True
            End If
        End Sub
        
        Private Sub SetFileCardSelectedState()
            Dim trueCount = ColumnList.Where(Function(c) c.IsForFileCard).Count()

            If trueCount > 0 AndAlso trueCount < ColumnList.Count Then
                AggregatedIsForFileCard = Nothing
            ElseIf trueCount = 0 Then
                AggregatedIsForFileCard = False
            ElseIf trueCount = ColumnList.Count Then
                AggregatedIsForFileCard = True
            End If
        End Sub

        Private Sub SetIncludeSelectedState()
            Dim trueCount = ColumnList.Where(Function(c) c.IsIncludedInQuery).Count()

            If trueCount > 0 AndAlso trueCount < ColumnList.Count Then
                AggregatedIsIncluded = Nothing
            ElseIf trueCount = 0 Then
                AggregatedIsIncluded = False
            ElseIf trueCount = ColumnList.Count Then
                AggregatedIsIncluded = True
            End If
        End Sub

        Private Sub SetCheckstatesSearch(value As Boolean?)
            ' Nothing becomes False, and during initialisation every value becomes False. Example:
            ' outside initialisation, True checks eligible columns, while False or Nothing clears
            ' all columns. During initialisation the second test fails and nothing changes.
            value = If(value, False) AndAlso Not _isInitial

            If value Then
                CheckAllSearch()
            Else
                If (value = False) AndAlso Not _isInitial Then UncheckAllSearch()
            End If
        End Sub

        Private Sub SetCheckstatesFilecard(value As Boolean?)
            value = If(value, False) AndAlso Not _isInitial

            If value Then
                CheckAllFilecards()
            Else
                If (value = False) AndAlso Not _isInitial Then UncheckAllFilecards()
            End If
        End Sub

        Private Sub SetCheckstatesExclude(value As Boolean?)
            value = If(value, False) AndAlso Not _isInitial

            If value Then
                CheckAllIncludes()
            Else
                If (value = False) AndAlso Not _isInitial Then UncheckAllIncludes()
            End If
        End Sub

#End Region

#Region "Command Methods"

        ' --- UP ---
        Private Function UpCanExecute() As Boolean
            ' Position 0 is the first row and cannot move up. Position -1 (no current item) is
            ' excluded as well.
            Return _columnListView.IsNotNull AndAlso _columnListView.CurrentPosition > 0
        End Function

        Private Sub UpExecute()
            ' The view position is passed as the ColumnList index.
            MoveItem(_columnListView.CurrentPosition, _columnListView.CurrentPosition - 1)
        End Sub
        ' --- DOWN ---
        Private Function DownCanExecute() As Boolean
            ' Allows positions 0 to Count-2. Example: with 4 columns, positions 0–2 enable Down,
            ' while 3 (the last row) and -1 (no current item) do not.
            Return _columnListView.IsNotNull AndAlso (_columnListView.CurrentPosition < (ColumnList.Count - 1) AndAlso
                                                      _columnListView.CurrentPosition >= 0)
        End Function

        Private Sub DownExecute()
            MoveItem(_columnListView.CurrentPosition, _columnListView.CurrentPosition + 1)
        End Sub

        ' --- Check Columns ---
        Private Function CheckCanExecute() As Boolean
            Return SelectedTable.IsNotNull AndAlso SelectedTable.TableExists
        End Function

        Private Sub ExecuteCheckColumnsCommand()
            Dim messageString As String
            Dim CheckProtocolList As List(Of String) = New List(Of String)
            Dim LogProtocolList As List(Of String) = New List(Of String)

            ' Loads the group reference before the column data is checked.
            SelectedTable.Table.GroupReference.LazyLoad()

            CheckProtocolList.Add($"Tabelle  {SelectedTable.Name.Highlight()}")
            CheckProtocolList.Add(LineSeperator)
            ' On success, the table's log messages are moved into LogProtocolList and cleared on
            ' the table.
            If SelectedTable.CorrectAndRefreshColumnData(False, True) Then
                SetColumnHasModify()
                If Not String.IsNullOrEmpty(SelectedTable.LogMessages) Then
                    LogProtocolList.Add(SelectedTable.LogMessages)
                    SelectedTable.LogMessages = String.Empty
                End If
                
                ' With nothing logged, clearing CheckProtocolList drops the heading. The plain OK
                ' message below is then taken and no file is written.
                If (LogProtocolList.Count = 0) Then
                    messageString = "Die Überprüfung wurde erfolgreich beendet."
                    CheckProtocolList.Clear()
                Else
                    messageString = $"Die Spalten wurden überprüft.{Environment.NewLine}" &
                                "Soll das Prüfprotokoll jetzt angezeigt werden?"
                End If
            Else
                ' On failure the log stays on the table and is added to the protocol, and
                ' ColumnList is re-announced to bindings.
                messageString = $"Die Spalten konnten nicht überprüft werden.{Environment.NewLine}" &
                                "Soll das Prüfprotokoll jetzt angezeigt werden?"
                LogProtocolList.Add(SelectedTable.LogMessages)
                RaisePropertyChanged(Function() ColumnList)
            End If

            If (CheckProtocolList.Count = 0) Then
                Helper.MessageBoxOk(messageString, TaskDialog.TaskDialogIcon.Information)
            Else
                ' The protocol is built as heading, separator, logs, separator. It is saved to a
                ' file before the user is asked, so choosing Yes finds it.
                CheckProtocolList.AddRange(LogProtocolList)
                CheckProtocolList.Add(LineSeperator)
                _CheckProtocolList = CheckProtocolList
                WriteProtocol()
                RaiseEvent UserInfo(messageString, "Information", TaskDialog.TaskDialogButtons.Yes Or TaskDialog.TaskDialogButtons.No, TaskDialog.TaskDialogIcon.Information)
            End If
        End Sub

        ' --- Reset Order ---
        Private Function ResetOrderCanExecute() As Boolean
            Return SelectedTable.IsNotNull AndAlso SelectedTable.TableExists
        End Function
        Private Sub ExecuteResetOrderCommand()
            SelectedTable.Table.GroupReference.LazyLoad()
            ' On success, log messages mean the order changed and no messages mean it already
            ' matched. On failure nothing is shown.
            If SelectedTable.CorrectAndRefreshColumnData(True, False) Then
                If Not String.IsNullOrEmpty(SelectedTable.LogMessages) Then
                    Helper.MessageBoxOk("Reihenfolge der Spalten zurückgesetzt.",
                       TaskDialog.TaskDialogIcon.Information)
                Else
                    Helper.MessageBoxOk("Reihenfolge entspricht bereits der Ursprungsreihenfolge.",
                       TaskDialog.TaskDialogIcon.Information)
                End If
                SetColumnHasModify()
            End If
        End Sub

        Private Sub ExecuteChangeColumnsCommand()
            ' Rebuilds from SelectedTable.ColumnData, re-sorts the view and selects the first
            ' column.
            RefreshColumnList()
            RaisePropertyChanged(Function() ColumnList)
        End Sub

        Public Sub GetProtocol()
            ' Uses the path of the last written protocol.
            Process.Start(_CheckProtocolPath)
        End Sub

        Private Sub WriteProtocol()
            Dim count As Integer

            ' The file name comes from GetNextFreeFilename for the base name in the application's
            ' log path with extension txt. FileMode.Create would overwrite an existing file of
            ' that name.
            _CheckProtocolPath = CynoDor.Shared.Tools.InOut.GetNextFreeFilename(IO.Path.Combine(ApplicationInfo.GetInfo().LogPath, "Prüfprotokoll"), "txt", True)
            Dim myFile As New FileStream(_CheckProtocolPath, FileMode.Create, FileAccess.Write)
            Dim mySWR As New StreamWriter(myFile)
            ' The first line is a timestamp followed by an empty line, from the NewLine inside the
            ' text plus WriteLine's own.
            mySWR.WriteLine($"Protokoll vom {Now}{Environment.NewLine}")
            For count = 0 To _CheckProtocolList.Count - 1
                mySWR.WriteLine(_CheckProtocolList(count))

            Next
            ' Closing the writer flushes the buffered lines, and the stream is closed after it.
            mySWR.Close()
            myFile.Close()
        End Sub

        ''' <summary>
        ''' Handles this class's own UserInfo event, so raising it shows the dialog synchronously
        ''' inside ExecuteCheckColumnsCommand.
        ''' </summary>
        Private Sub UserInfoHandle(message As String, header As String, butn As TaskDialog.TaskDialogButtons, symb As TaskDialog.TaskDialogIcon) Handles Me.UserInfo
            InformUser(message, header, butn, symb)
        End Sub

        Private Sub InformUser(message As String, header As String, butn As TaskDialog.TaskDialogButtons,
            symb As TaskDialog.TaskDialogIcon)
            Dim msgReturn As MessageBoxResult
            msgReturn = Helper.ShowMessageBox(message, header, butn, symb)
            ' Only Yes opens the protocol file. Any other result does nothing.
            If msgReturn = MessageBoxResult.Yes Then
                GetProtocol()
            End If
        End Sub

        Private Sub OnCurrentColumnChanged(sender As Object, e As EventArgs)
            ' Every change of the current column re-evaluates Up and Down.
            UpdateButtons()
        End Sub

#End Region

#Region "Private Methoden"

        ''' <summary>
        ''' Shifts SequenceNumber of each column between the two indices by one toward the old slot,
        ''' gives the moved column neuerIndex, then moves it in the collection. Example: moving 1 to
        ''' 3 with numbers 0–3 turns columns 3 and 2 into 2 and 1, and the loop ends with
        ''' TempColumnInfo on column 1, which gets 3. Numbers stay equal to positions only if they
        ''' matched before.
        ''' </summary>
        Private Sub MoveItem(alterIndex As Integer, neuerIndex As Integer)
            RaiseEvent CancelEdit()
            Dim TempColumnInfo As ColumnInfoVI = ColumnList(neuerIndex)

            If alterIndex < neuerIndex Then
                For i As Integer = neuerIndex To alterIndex + 1 Step -1
                    TempColumnInfo.SequenceNumber -= 1
                    TempColumnInfo = ColumnList(i - 1)
                Next
            Else
                ' Moving up, example 3 to 1: columns 1 and 2 go up by one and TempColumnInfo ends
                ' on column 3. Equal indices run no loop and just reassign the same number.
                For i As Integer = neuerIndex To alterIndex - 1 Step 1
                    TempColumnInfo.SequenceNumber += 1
                    TempColumnInfo = ColumnList(i + 1)
                Next
            End If
            TempColumnInfo.SequenceNumber = neuerIndex
            ColumnList.Move(alterIndex, neuerIndex)

            ' Keeps the moved column current so repeated Up/Down act on it, then re-evaluates both
            ' buttons.
            _columnListView.MoveCurrentToPosition(neuerIndex)
            UpdateButtons()
        End Sub

#End Region

#Region "IDropTarget"

        Public Sub DragOver(dropInfo As IDropInfo) Implements IDropTarget.DragOver
            ' Returning without setting Effects refuses the drop. A read-only list, a drop onto
            ' itself and non-column data or targets are rejected.
            If IsReadonlyControl Then Return

            If dropInfo.Data Is dropInfo.TargetItem Then Return
            If TypeOf dropInfo.Data Is ColumnInfoVI = False Then Return
            If TypeOf dropInfo.TargetItem Is ColumnInfoVI = False Then Return

            dropInfo.DropTargetAdorner = DropTargetAdorners.Highlight
            dropInfo.Effects = DragDropEffects.Move
        End Sub

        Public Sub Drop(dropInfo As IDropInfo) Implements IDropTarget.Drop
            Dim quellSpalte As ColumnInfoVI = TryCast(dropInfo.Data, ColumnInfoVI)
            Dim endSpalte As ColumnInfoVI = Nothing

            ' Before and after both resolve to the target column, so the dragged column takes the
            ' target's index either way, and MoveItem shifts the columns in between.
            If (dropInfo.InsertPosition And RelativeInsertPosition.BeforeTargetItem) =
               RelativeInsertPosition.BeforeTargetItem Then
                endSpalte = TryCast(dropInfo.TargetItem, ColumnInfoVI)
            ElseIf (dropInfo.InsertPosition And RelativeInsertPosition.AfterTargetItem) =
                   RelativeInsertPosition.AfterTargetItem Then
                endSpalte = TryCast(dropInfo.TargetItem, ColumnInfoVI)
            End If

            ' Indices are looked up in ColumnList, the underlying collection, not in the sorted
            ' view.
            Dim alterIndex As Integer = ColumnList.IndexOf(quellSpalte)
            Dim neuerIndex As Integer = ColumnList.IndexOf(endSpalte)

            MoveItem(alterIndex, neuerIndex)
        End Sub

#End Region

    End Class

End Namespace
