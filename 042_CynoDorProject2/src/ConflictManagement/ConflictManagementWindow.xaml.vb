' Shows a dialog in which the user reviews the tables to be added, the tables to be removed and
' the conflicting tables, then decides how to proceed. The constructor hides the empty sections
' and fills in default group and alias values on the tables to add. It then hands the three lists,
' which the window's properties forward to, to a view model that serves as the DataContext. Click
' handlers flip the Ignore flag on the selected rows or assign groups to them, and each such
' change re-checks whether OK may be enabled. The button the user closes with is recorded in
' DlgResult for the caller to read afterwards.
Option Explicit On
Option Strict On

Imports CynoDor.Project2.ConflictManagement.ViewModel
Imports CynoDor.Project2.DataTypes
Imports CynoDor.Project2.DataTypes.Tools

Namespace ConflictManagement

Public Class ConflictManagementWindow

    ''' <summary>
    ''' Groups passed on to the GroupSelector when the user assigns a group to the tables being
    ''' added.
    ''' </summary>
    Public Property GroupsNotAllowToModify As Dictionary(Of String, String)

    ''' <summary>
    ''' Created on first access, because the constructor writes the table properties before the
    ''' DataContext is set, and those properties forward to this view model.
    ''' </summary>
    Private ReadOnly Property ViewModel() As ConflictManagementVM
        Get
            If _viewModel Is Nothing Then
                _viewModel = New ConflictManagementVM
            End If

            Return _viewModel
        End Get
    End Property

    Private _viewModel As ConflictManagementVM

    Sub New(ByVal newRel As List(Of TableVM), ByVal oldRel As List(Of TableVM), ByVal konfliktRel As List(Of TableVM), ByVal groupList As List(Of LinqGroupListItem), ByVal lNoModifyGroup As Dictionary(Of String, String))
        InitializeComponent()
        Try
            ' If either list is Nothing, the resulting exception is caught below, so the remaining
            ' setup, including the DataContext, is skipped.
            If newRel.Count + oldRel.Count = 0 Then
                Changes.Visibility = Visibility.Collapsed
            Else

                ' Focus goes to the first visible list, so the action buttons start out targeting
                ' that list.
                If (newRel.Count > 0) Then
                    TableAdd.Focus()
                Else
                    grbAdd.Visibility = Visibility.Collapsed
                    TableDelete.Focus()
                End If


                If oldRel.Count = 0 Then
                    grbRemove.Visibility = Visibility.Collapsed
                End If

                ' Gives every table to add that has no group the first available group. For
                ' example, with groups "A" and "B", a new table with an empty GroupName becomes
                ' "A", while one already in "B" keeps "B".
                If groupList.IsNotEmpty Then
                    Dim firstGroup = groupList.FirstOrDefault
                    If firstGroup.IsNotNull Then
                        For Each Element In newRel
                            If Element.GroupName.IsNullOrEmpty Then
                                Element.GroupName = firstGroup.Name
                            End If


                        Next
                    End If
                End If

                ' A table without an alias shows its own name as the alias.
                For Each Element In newRel
                    If Element.AliasName.IsNullOrEmpty Then
                        Element.AliasName = Element.Name
                    End If
                Next

                TableDataAdd = newRel
                TableDataRemove = oldRel

                Changes.Visibility = Visibility.Visible
            End If
            If konfliktRel.Count = 0 Then
                grbKonflikt.Visibility = Visibility.Collapsed
            Else
                grbKonflikt.Visibility = Visibility.Visible
                TableDataIgnore = konfliktRel
            End If


            Me.GroupsNotAllowToModify = lNoModifyGroup
            Me.ViewModel.GroupList = groupList
            Me.DataContext = ViewModel
            btnHelp.HelpDirectory = Globals.Info.HelpDirectory
            btnHelp.Version = Globals.Info.HelpVersion

            ' Runs after the default groups are filled in, so OK starts out enabled whenever every
            ' table to add has a group.
            SetEnabledOKButton()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub

    Public Property TableDataIgnore As List(Of TableVM)
        Get
            Return ViewModel.TableDataIgnore
        End Get
        Set(ByVal value As List(Of TableVM))
            ViewModel.TableDataIgnore = value
        End Set
    End Property

    Public Property TableDataRemove As List(Of TableVM)
        Get
            Return ViewModel.TableDataRemove
        End Get
        Set(ByVal value As List(Of TableVM))
            ViewModel.TableDataRemove = value
        End Set
    End Property

    Public Property TableDataAdd As List(Of TableVM)
        Get
            Return ViewModel.TableDataAdd
        End Get
        Set(ByVal value As List(Of TableVM))
            ViewModel.TableDataAdd = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by the OK, Ignore and Cancel handlers. If the window is closed any other way, it
    ''' keeps the enum's default value.
    ''' </summary>
    Public Property DlgResult As DialogResultEnum

    ''' <summary>
    ''' Toggles relative to the clicked row and applies the result to every selected row. If the
    ''' clicked row has Ignore False, all selected rows get True, including rows that were already
    ''' True.
    ''' </summary>
    Private Sub SwitchIgnore(ByVal table As TableVM, ByVal cListView As ListView)
        SwitchIgnore(Not table.Ignore, cListView)
    End Sub

    Private Sub SwitchIgnore(ByVal value As Boolean, ByVal cListView As ListView)
        For Each cTablevm As TableVM In cListView.SelectedItems
            cTablevm.Ignore = value
        Next

        SetEnabledOKButton()
    End Sub

    Private Sub SetEnabledOKButton()
        Dim countTableAdd As Integer = 0
        If Not ViewModel.TableDataAdd Is Nothing Then
            ' VB string equality treats Nothing as equal to "", so tables whose group is null also
            ' count here. Three tables, one without a group and not ignored, gives 1, and OK is
            ' disabled. Ignoring that table gives 0, and OK is enabled.
            countTableAdd = ViewModel.TableDataAdd.Where(Function(az) az.GroupName = "" AndAlso Not az.Ignore).Count
        End If
        If countTableAdd = 0 Then
            btnOK.IsEnabled = True
        Else
            btnOK.IsEnabled = False
        End If
    End Sub

    Private Sub Gruppenzuweisung()
        Dim clickedTable As TableVM = DirectCast(TableAdd.SelectedItem, TableVM)
        ' The dialog opens preselected with the group of the primary selected row, but the chosen
        ' group is then written to every selected row.
        Dim dlg As GroupSelector = New GroupSelector(clickedTable.GroupName, Me.ViewModel.GroupList, GroupsNotAllowToModify)
        If dlg.ShowDialog() Then
            Dim selectedGroup = dlg.SelectedGroup

            For Each item As TableVM In TableAdd.SelectedItems
                item.GroupName = selectedGroup
            Next
        End If
        ' Runs even when the dialog is cancelled, which does no harm because the check recomputes
        ' from scratch.
        SetEnabledOKButton()
    End Sub

    ''' <summary>
    ''' Resolves the target list from the keyboard focus, which can sit on the ListView itself or on
    ''' one of its items. An item is mapped to its list through its Status. An item with any other
    ''' status leaves the target empty, and nothing changes.
    ''' </summary>
    Private Sub SwitchButtons(ByVal value As Boolean)
        Dim cListView As ListView = Nothing
        Dim selected As IInputElement = FocusManager.GetFocusedElement(FocusScope)

        If TypeOf selected Is ListView Then
            cListView = DirectCast(selected, ListView)
        ElseIf TypeOf selected Is ListViewItem Then
            Dim cListViewItem As ListViewItem = DirectCast(selected, ListViewItem)
            Dim cTableVm As TableVM = DirectCast(cListViewItem.Content, TableVM)
            If cTableVm.Status = TableVM.StatusEn.Add Then
                cListView = TableAdd
            ElseIf cTableVm.Status = TableVM.StatusEn.Remove Then
                cListView = TableDelete
            End If
        End If

        If Not cListView Is Nothing Then


            ' The flag means the opposite in each list. "Add" (False) keeps rows in TableAdd to be
            ' added and marks rows in TableDelete as not to be removed. "Delete" (True) does the
            ' reverse, matching the button labels set in TableGotFocus.
            If cListView.Name = "TableAdd" Then
                SwitchIgnore(value, cListView)
            Else
                SwitchIgnore(Not value, cListView)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps an existing multi-selection when the click lands inside it, so the following action
    ''' applies to the whole selection. Items are compared by Name.
    ''' </summary>
    Private Sub SetClickedItemAsSelectedItem(ByVal clickedItem As TableVM, ByRef listView As ListView)
        If listView.SelectedItem IsNot Nothing Then
            Dim selectedItem As TableVM = DirectCast(listView.SelectedItem, TableVM)
            If clickedItem.Name <> selectedItem.Name Then
                ' only reset selected items if the clicked item is not contained in them
                ' that allows multi-select on another image
                If Not listView.SelectedItems.Contains(clickedItem) Then
                    ' change selected item to the one clicked
                    listView.SelectedItem = clickedItem
                End If
            End If
        Else
            ' no selected item -> set clicked item as selected
            listView.SelectedItem = clickedItem
        End If
    End Sub

    Private Sub GroupName_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Try

            Dim Control As TextBlock = CType(sender, TextBlock)
            Dim clickedItem As TableVM = CType(Control.DataContext, TableVM)
            SetClickedItemAsSelectedItem(clickedItem, TableAdd)
            ' A row showing this text is marked as not being added, so no group selector is opened
            ' for it.
            If Control.Text <> "wird nicht hinzugefügt" Then
                Gruppenzuweisung()
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub TableAdd_btnStatusAdd_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            SwitchButtons(False)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub TableAdd_btnStatusDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            SwitchButtons(True)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub TableAdd_ImStatus_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Try

            Dim Control As Image = CType(sender, Image)
            Dim clickedItem As TableVM = CType(Control.DataContext, TableVM)
            SetClickedItemAsSelectedItem(clickedItem, TableAdd)
            SwitchIgnore(clickedItem, TableAdd)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub TableDelete_ImStatus_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Try

            Dim Control As Image = CType(sender, Image)
            Dim clickedItem As TableVM = CType(Control.DataContext, TableVM)
            SetClickedItemAsSelectedItem(clickedItem, TableDelete)
            SwitchIgnore(clickedItem, TableDelete)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub AddTablesToGroup_btnStatusAdd_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Gruppenzuweisung()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the conflict list read-only in practice by clearing any selection as soon as it is
    ''' made.
    ''' </summary>
    Private Sub Konflikt_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            TableKonflikt.UnselectAll()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only one list keeps a selection at a time, so the shared buttons act on a single list. The
    ''' buttons are relabeled to suit that list, and group assignment is offered only for tables
    ''' being added.
    ''' </summary>
    Private Sub TableGotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim currentTable As ListView = DirectCast(sender, ListView)
            If currentTable.Name = "TableAdd" Then
                TableDelete.UnselectAll()
                ibtnAdd.Text = "Hinzufügen"
                ibtnDelete.Text = "Nicht hinzufügen"
                ibtnGroupAdd.Visibility = Windows.Visibility.Visible
            Else
                TableAdd.UnselectAll()
                ibtnAdd.Text = "Nicht Entfernen"
                ibtnDelete.Text = "Entfernen"
                ibtnGroupAdd.Visibility = Windows.Visibility.Collapsed
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' The result is stored before Close so the caller can read it once ShowDialog returns.
            DlgResult = DialogResultEnum.Ok
            Me.Close()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub Ignore_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' Same pattern as OK: the choice is recorded first, then the window closes.
            DlgResult = DialogResultEnum.Ignore
            Me.Close()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' Records the cancellation before closing, so the caller sees Cancel rather than the
            ' enum's default value.
            DlgResult = DialogResultEnum.Cancel
            Me.Close()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

End Class

End Namespace
