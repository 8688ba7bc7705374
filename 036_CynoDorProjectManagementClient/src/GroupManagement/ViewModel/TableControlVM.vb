' Backs a table detail control: it holds the selected TableTreeViewItem, passes its column-list
' and property changes on to listeners, and offers one command that reassigns the table's file or
' database source. Setting SelectedTable moves both PropertyChanged handlers from the old item to
' the new one, so only the current item drives this view model's notifications. The command opens
' a TableBrowser dialog and rejects a table that is already in the group under another alias. It
' then applies the choice, can apply matching entries to missing sibling tables, and finally saves
' through ProjektManagementDataStoreBL and refreshes.
Imports System.ComponentModel
Imports System.ComponentModel.Composition
Imports System.IO
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.Windows

Namespace GroupManagement.ViewModel
Public Class TableControlVM
    Inherits ViewModelBase

    Public Sub New()

    End Sub

#Region "Properties"

    ''' <summary>
    ''' Raised after every SetTableItem call in the command, once for the selected table and once
    ''' for each sibling remapped in the apply-to-all loop.
    ''' </summary>
    Public Event ColumnChanged()
    ''' <summary>
    ''' Raised from Table_PropertyChanged for any property change of the selected item, not only for
    ''' a change of its name.
    ''' </summary>
    Public Event NameChanged(ByRef item As TableTreeViewItem)
    Dim _selectedTable As TableTreeViewItem

    Property SelectedTable As TableTreeViewItem
        Get
            Return _selectedTable
        End Get
        Set(value As TableTreeViewItem)
            ' Both handlers are detached from the outgoing item first; otherwise a previously
            ' selected item would keep raising NameChanged and column notifications here.
            If ExtensionFunctions.IsNotNull(_selectedTable) Then
                RemoveHandler _selectedTable.PropertyChanged, AddressOf Table_PropertyChanged
                RemoveHandler _selectedTable.PropertyChanged, AddressOf SelectedTable_PropertyChanged
            End If
            _selectedTable = value
            AddHandler _selectedTable.PropertyChanged, AddressOf Table_PropertyChanged
            If Not IsNothing(_selectedTable) Then
                ' Records the item's name as it is at the moment of selection.
                _selectedTable.OldTableName = _selectedTable.Name

                ' Hide is nullable; an unset value is turned into False so the item always carries
                ' a definite flag once selected.
                If _selectedTable.Table.Hide Is Nothing Then _selectedTable.Table.Hide = False
                AddHandler SelectedTable.PropertyChanged, AddressOf SelectedTable_PropertyChanged
            End If

            RaisePropertyChanged(Function() SelectedTable)
            ' Raised on the item itself; the expression only supplies the name
            ' "PrimaryKeyColumnData", which matches the item's own property, so bindings to the
            ' item's lists re-read them.
            SelectedTable.RaisePropertyChanged(Function() PrimaryKeyColumnData)
            SelectedTable.RaisePropertyChanged(Function() LegendDescriptionColumnData)
        End Set
    End Property

    Public ReadOnly Property LegendDescriptionColumnData As List(Of ColumnInfoVI)
        Get
            ' With no selection an empty list is returned, so bindings get an empty collection
            ' rather than Nothing.
            If IsNothing(SelectedTable) Then Return New List(Of ColumnInfoVI)
            Return SelectedTable.LegendDescriptionColumnData
        End Get
    End Property

    Public ReadOnly Property PrimaryKeyColumnData As List(Of ColumnInfoVI)
        Get
            If IsNothing(SelectedTable) Then Return New List(Of ColumnInfoVI)
            Return SelectedTable.PrimaryKeyColumnData
        End Get
    End Property

    Dim _isReadonlyControl As Boolean
    Property IsReadonlyControl As Boolean
        Get
            Return _isReadonlyControl
        End Get
        Set(value As Boolean)
            _isReadonlyControl = value
            RaisePropertyChanged(Function() IsReadonlyControl)
        End Set
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Re-announces SelectedTable so bindings re-read an item that was changed in place, for
    ''' example by SetTableItem.
    ''' </summary>
    Public Sub Refresh()
        RaisePropertyChanged(Function() SelectedTable)
    End Sub

#End Region

#Region "Commands"

    Dim _changeFileTableCommand As ICommand
    Public ReadOnly Property ChangeFileTableCommand As ICommand
        Get
            ' Created once on first access; it can execute only while a table is selected.
            If ObjectExtensions.IsNull(_changeFileTableCommand) Then
                _changeFileTableCommand = New ViewModelCommand(Of TableControlVM)(Me, Function() ExtensionFunctions.IsNotNull(SelectedTable), Sub() ExecuteAddFileTableCommand())
            End If

            Return _changeFileTableCommand
        End Get
    End Property

    ''' <summary>
    ''' Takes one of two paths. If the group has path conflicts, the browser opens at the stored
    ''' path, and the chosen path may also be applied to the other missing tables. Without
    ''' conflicts, a browser is opened only for this table.
    ''' </summary>
    Private Sub ExecuteAddFileTableCommand()
        ' The data store is disposed when the Using block ends, which is after SaveChanges below.
        Using _projectManagementDataBL As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
            If ObjectExtensions.IsNull(SelectedTable) Then
                Exit Sub
            End If

            Dim group As Group = SelectedTable.Table.Group

            Dim applyToAll As Boolean = False

            ' Number of conflict tables in the group; zero when GetConflictTables returns Nothing.
            ' Counts above 1 later enable the apply-to-all prompt.
            Dim anzahlAliasKonflikte = 0
            If ExtensionFunctions.IsNotNull(_projectManagementDataBL.GetConflictTables(group)) Then
                anzahlAliasKonflikte = _projectManagementDataBL.GetConflictTables(group).Count
            End If

            If anzahlAliasKonflikte > 0 Then
                ' True only when the table was missing and the user agreed to remap it; this gates
                ' the apply-to-all question further down.
                Dim dirtyFlag As Boolean

                If Not SelectedTable.TableExists Then
                    If Helper.MessageBoxYesNo($"Die Tabelle {SelectedTable.Table.DisplayName.Highlight()} wurde nicht gefunden. Wollen Sie sie aus einem anderen Pfad zuordnen?") = MessageBoxResult.No Then
                        Exit Sub
                    End If
                    dirtyFlag = True
                End If

                Dim tableBrowser As TableBrowser
                ' No DatabasePath means a file table, so browsing starts at FilePath; otherwise it
                ' starts at the database path.
                If ObjectExtensions.IsNull(SelectedTable.Table.DatabasePath) Then
                    tableBrowser = New TableBrowser(TableTypeEnum.File, SelectedTable.Table.FilePath, SelectedTable.Table, "Single")
                Else
                    tableBrowser = New TableBrowser(TableTypeEnum.Database, SelectedTable.Table.DatabasePath, SelectedTable.Table, "Single")
                End If
                If ExtensionFunctions.IsNotNull(Owner) Then
                    tableBrowser.Owner = Window.GetWindow(Owner)
                End If
                Dim res = tableBrowser.ShowDialog()
                ' Reduces the nullable dialog result to a plain flag: a False result or a dialog
                ' with no selected item both leave res False.
                If Not res Then
                    res = False
                ElseIf ExtensionFunctions.IsNotNull(tableBrowser.SelectedItem) Then
                    res = True
                Else
                    res = False
                End If

                If res Then
                    Dim aliasName = tableBrowser.SelectedItem.Name

                    ' Database and file tables use different duplicate rules below.
                    Dim isDatabaseTable = ExtensionFunctions.IsNotNull(tableBrowser.SelectedItem.DatabasePath)
                    If isDatabaseTable Then
                        ' Rejected when the group already has a table with this display name and
                        ' that name isn't this table's own alias; picking the table's own alias
                        ' again passes.
                        If (ExtensionFunctions.IsNotNull(_projectManagementDataBL.GetTableByDisplayName(aliasName, group))) And (Not SelectedTable.Table.AliasInternal.IsEqual(aliasName)) Then
                            Helper.MessageBoxOk($"Die Tabelle {tableBrowser.SelectedItem.Name.Highlight()} ist schon Teil dieser Gruppe und kann nicht erneut hinzugefügt werden.", TaskDialogIcon.Warning)
                            Exit Sub
                        End If
                    Else
                        ' For file tables, a name clash counts only if this table has a FilePath
                        ' and the bare file names differ. So x.dbf moved from one folder to
                        ' another is accepted as a relocation.
                        If (ExtensionFunctions.IsNotNull(_projectManagementDataBL.GetTableByDisplayName(aliasName, group))) And
                    (ExtensionFunctions.IsNotNull(SelectedTable.Table.FilePath)) And (Path.GetFileName(SelectedTable.Table.FileName) <> Path.GetFileName(tableBrowser.SelectedItem.FileName)) Then
                            Helper.MessageBoxOk($"Die Tabelle {tableBrowser.SelectedItem.Name.Highlight()} ist schon Teil dieser Gruppe und kann nicht erneut hinzugefügt werden.", TaskDialogIcon.Warning)
                            Exit Sub
                        End If
                    End If

                    SelectedTable.SetTableItem(tableBrowser.SelectedItem)
                    RaiseEvent ColumnChanged()
                    SelectedTable.IsSelected = True
                    Dim msg = "Der Pfad wurde erfolgreich zugewiesen. Soll er bei den nächsten Pfadkonflikten auch verwendet werden?"

                    ' Both branches ask the same question; it appears only after a confirmed remap
                    ' when at least two conflicts exist.
                    If ExtensionFunctions.IsNotNull(SelectedTable.Table.FilePath) And (anzahlAliasKonflikte > 1) And (dirtyFlag = True) Then
                        applyToAll = Helper.MessageBoxYesNo(msg) = MessageBoxResult.Yes
                    ElseIf ExtensionFunctions.IsNotNull(SelectedTable.Table.DatabasePath) And (anzahlAliasKonflikte > 1) And (dirtyFlag = True) Then
                        applyToAll = Helper.MessageBoxYesNo(msg) = MessageBoxResult.Yes
                    End If

                    If applyToAll Then
                        ' Walks the sibling tables under the same parent, and only those whose
                        ' table is missing are remapped.
                        For Each i In SelectedTable.Parent.Children.OfType(Of TableTreeViewItem)()
                            If Not i.Table.TableExists Then
                                Dim _Table = _projectManagementDataBL.GetTableByDisplayName(i.AliasName, group)

                                If (_Table IsNot Nothing) And (Not SelectedTable.Table.AliasInternal.IsEqual(i.AliasName)) AndAlso i.Table.TableExists Then
                                    Helper.MessageBoxOk($"Die Tabelle {tableBrowser.SelectedItem.Name.Highlight()} ist schon Teil dieser Gruppe und kann nicht erneut hinzugefügt werden.", TaskDialogIcon.Warning)
                                Else
                                    ' Candidates come from the browser's Items and are matched by
                                    ' name first; for files a second try compares only the file
                                    ' names, so a renamed alias with the same file still matches.
                                    Dim newItem As TableItem = tableBrowser.Items.FirstOrDefault(Function(z) z.Name = i.Name)

                                    If Not isDatabaseTable Then
                                        If ObjectExtensions.IsNull(newItem) Then
                                            newItem = tableBrowser.Items.FirstOrDefault(Function(z) Path.GetFileName(z.FileName) = Path.GetFileName(i.TableFileName))
                                        End If

                                        If ExtensionFunctions.IsNotNull(newItem) Then
                                            ' The new path is stored through the data store before
                                            ' the tree item is updated, so the saved table and the
                                            ' item agree.
                                            _projectManagementDataBL.ChangeFilePath(i.Table, group, newItem.FilePath, newItem.FileName)
                                            i.SetTableItem(newItem)
                                            RaiseEvent ColumnChanged()
                                            i.IsSelected = True
                                        End If
                                    Else
                                        If ExtensionFunctions.IsNotNull(newItem) Then

                                            Dim DatabasePath = newItem.DatabasePath
                                            ' Database tables only need the new database path
                                            ' stored.
                                            _projectManagementDataBL.ChangeDatabasePath(i.Table, DatabasePath)
                                            i.SetTableItem(newItem)
                                            RaiseEvent ColumnChanged()
                                            i.IsSelected = True
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    End If
                End If
            Else
                Dim tableBrowser As TableBrowser
                ' Without conflicts, the browser is built from the table itself, and the type is
                ' chosen by whether FilePath is set.
                If ExtensionFunctions.IsNotNull(SelectedTable.Table.FilePath) Then
                    tableBrowser = New TableBrowser(SelectedTable.Table, TableTypeEnum.File)
                Else
                    tableBrowser = New TableBrowser(SelectedTable.Table, TableTypeEnum.Database)
                End If
                If ExtensionFunctions.IsNotNull(Owner) Then
                    tableBrowser.Owner = Window.GetWindow(Owner)
                End If
                Dim res = tableBrowser.ShowDialog()
                If Not res Then
                    res = False
                ElseIf ExtensionFunctions.IsNotNull(tableBrowser.SelectedItem) Then
                    res = True
                Else
                    res = False
                End If

                If res Then
                    Dim aliasName = tableBrowser.SelectedItem.Name

                    ' The same rule as for database tables is applied here to both kinds: an
                    ' existing display name other than this table's own alias blocks the change.
                    If (ExtensionFunctions.IsNotNull(_projectManagementDataBL.GetTableByDisplayName(aliasName, group))) And (Not SelectedTable.Table.AliasInternal.IsEqual(aliasName)) Then
                        Helper.MessageBoxOk($"Die Tabelle {tableBrowser.SelectedItem.Name.Highlight()} ist schon Teil dieser Gruppe und kann nicht erneut hinzugefügt werden.", TaskDialogIcon.Warning)
                    Else
                        SelectedTable.SetTableItem(tableBrowser.SelectedItem)
                        RaiseEvent ColumnChanged()
                    End If
                End If
            End If

            ' Reached unless an earlier Exit Sub left the method, so a cancelled dialog still
            ' refreshes validity, saves and refreshes. The parent group's validity is recomputed
            ' from whether this table now exists.
            If ExtensionFunctions.IsNotNull(SelectedTable) Then
                Dim groupTreeViewItem = TryCast(SelectedTable.Parent, GroupTreeViewItem)
                If ExtensionFunctions.IsNotNull(groupTreeViewItem) Then
                    groupTreeViewItem.RefreshIsValid(SelectedTable.TableExists)
                End If
                _projectManagementDataBL.SaveChanges()
            End If
            Refresh()
        End Using
    End Sub

    Private Sub SelectedTable_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Only the two column-list notifications are passed on; names are compared through
        ' GetPropertyName, so they follow the item's property names.
        If e.PropertyName = SelectedTable.GetPropertyName(Function() SelectedTable.PrimaryKeyColumnData) Then
            RaisePropertyChanged(Function() PrimaryKeyColumnData)
        ElseIf e.PropertyName = SelectedTable.GetPropertyName(Function() SelectedTable.LegendDescriptionColumnData) Then
            RaisePropertyChanged(Function() LegendDescriptionColumnData)
        End If
    End Sub

    Private Sub Table_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Dim item = TryCast(sender, TableTreeViewItem)
        ' When the sender is this view model instead of an item, the currently selected item is
        ' reported; any other sender is ignored.
        If ObjectExtensions.IsNull(item) Then
            Dim vm = TryCast(sender, TableControlVM)
            If ObjectExtensions.IsNull(vm) Then
                Exit Sub
            End If
            item = vm.SelectedTable
        End If
        RaiseEvent NameChanged(item)
    End Sub
#End Region

End Class
End Namespace
