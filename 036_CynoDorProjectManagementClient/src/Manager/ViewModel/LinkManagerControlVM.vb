' Backs a list of table relations for one of four contexts (user, single group, group folder or
' admin) and drives loading, selection, adding and deleting. Loading goes through GetLinkData, run
' either directly by RefreshLinkData or on a BackgroundWorker. GetLinkData reads relations from
' TableRelationBL for the current Groups, narrows them with FilterList and wraps each in a
' TableRelationVM carrying its read-only flag and a shared tree of table root items. A relation
' can be requested for selection at any time through SelectTableRelation(guid); while IsLoading is
' set the id is only stored and is applied when the load finishes. DeleteTableRelation confirms,
' deletes the entity from the data store and then from TableRelationData, keeping Count in step.
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.Contracts.Data.Interfaces
Imports CynoDor.Project.Management.Client.ViewModel
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports ManagementData = CynoDor.Project.ManagementData
Imports ManagementShared = CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.Management.Shared.Types.Search

Namespace Manager.ViewModel

    Public Class LinkManagerControlVM
        Inherits BaseManagerControlVM

#Region "Properties"
        ''' <summary>
        ''' Backing value for CanAdd; starts True and changes only through the CanAdd setter.
        ''' </summary>
        Private _canAdd As Boolean = True

        ''' <summary>
        ''' Shadows the base User; in the User context GetLinkData loads nothing while this is
        ''' Nothing, and IsTableRelationReadonly passes it to IsReadOnly.
        ''' </summary>
        Public Shadows Property User As ManagementData.User

        ''' <summary>
        ''' In the User context a selection is deletable if it is not read-only and either it is the
        ''' relation last requested through SelectTableRelation(guid) or it has no macros; a
        ''' relation with macros otherwise falls through to the final Return False. Other contexts
        ''' only require a non-read-only selection. The setter ignores its value and only re-raises
        ''' the notification so bindings read the getter again.
        ''' </summary>
        Public Overrides Property CanDelete As Boolean
            Get
                Select Case ContextType
                    Case ContextType.User
                        If SelectedTableRelation Is Nothing OrElse SelectedTableRelation.IsReadonly Then Return False

                        ' TableRelationIdmeSelect keeps the requested id after
                        ' TableRelationIdToSelect is cleared, so the requested relation stays
                        ' deletable even when it has macros.
                        If SelectedTableRelation.TableRelationId = TableRelationIdmeSelect Then Return True
                        If Not SelectedTableRelation.HasMacro Then Return True

                    Case Else
                        Return SelectedTableRelation IsNot Nothing AndAlso Not SelectedTableRelation.IsReadonly
                End Select
                Return False
            End Get
            Set(value As Boolean)
                RaisePropertyChanged("CanDelete")
            End Set
        End Property

        Public Overrides Property CanCopy As Boolean

        Public Overrides Property CanAdd As Boolean
            Set(value As Boolean)
                _canAdd = value
                RaisePropertyChanged("CanAdd")
            End Set
            Get
                Return _canAdd
            End Get
        End Property

        ''' <summary>
        ''' Refreshing is always allowed; assigned values are discarded.
        ''' </summary>
        Public Overrides Property CanRefresh As Boolean
            Get
                Return True
            End Get
            Set(value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base Groups; what GetLinkData needs from it depends on ContextType: a
        ''' non-empty list for User, exactly one group for Group, any non-null list for GroupFolder,
        ''' and nothing for Admin.
        ''' </summary>
        Public Shadows Property Groups As List(Of ManagementData.Group)

        Private _tableRelationData As ObservableCollection(Of TableRelationVM)
        ''' <summary>
        ''' Replacing the collection copies its size into Count; assigning Nothing leaves Count
        ''' unchanged. Items added or removed later do not pass through this setter, so AddItem and
        ''' DeleteTableRelation update Count themselves.
        ''' </summary>
        Public Property TableRelationData As ObservableCollection(Of TableRelationVM)
            Set(value As ObservableCollection(Of TableRelationVM))
                _tableRelationData = value
                If value IsNot Nothing Then Count = value.Count
                RaisePropertyChanged("TableRelationData")
            End Set
            Get
                Return _tableRelationData
            End Get
        End Property

        ''' <summary>
        ''' Selection mode name for the bound list: in the User context one relation at a time, in
        ''' other contexts several, which DeleteCurrentItem handles through SelectedTableRelations.
        ''' </summary>
        Public ReadOnly Property SelectionMode As String
            Get
                Return If(ContextType = ContextType.User, "Single", "Extended")
            End Get
        End Property

        Private _selectedTableRelation As TableRelationVM
        ''' <summary>
        ''' Notifications are raised even when the same item is assigned again, so CanAdd and
        ''' CanDelete are re-evaluated after every assignment, including the clearing one in
        ''' DeleteTableRelation.
        ''' </summary>
        Public Property SelectedTableRelation As TableRelationVM
            Set(value As TableRelationVM)
                If _selectedTableRelation IsNot value Then
                    _selectedTableRelation = value
                End If
                RaisePropertyChanged("CanAdd")
                RaisePropertyChanged("CanDelete")
                RaisePropertyChanged("SelectedTableRelation")
            End Set
            Get
                Return _selectedTableRelation
            End Get
        End Property

        Private _selectedTableRelations As List(Of TableRelationVM)
        ''' <summary>
        ''' Created on first read so DeleteCurrentItem can read Count without a null check; setting
        ''' it re-raises CanDelete.
        ''' </summary>
        Public Property SelectedTableRelations As List(Of TableRelationVM)
            Get
                If _selectedTableRelations Is Nothing Then _selectedTableRelations = New List(Of TableRelationVM)
                Return _selectedTableRelations
            End Get
            Set(value As List(Of TableRelationVM))
                _selectedTableRelations = value
                RaisePropertyChanged("SelectedTableRelations")
                RaisePropertyChanged("CanDelete")
            End Set
        End Property

        ''' <summary>
        ''' Pending id waiting to be selected; cleared once applied. IsTableRelationReadonly also
        ''' reads it, so it is still set while GetLinkData builds the read-only flags.
        ''' </summary>
        Private Property TableRelationIdToSelect As Guid
        ''' <summary>
        ''' Copy of the last requested id that is not cleared when the selection is applied;
        ''' CanDelete compares against it.
        ''' </summary>
        Private Property TableRelationIdmeSelect As Guid
        ''' <summary>
        ''' Stores the id in both fields; during a load only the id is recorded, and RefreshLinkData
        ''' or WorkerRefreshLinkDataCompleted applies it after IsLoading drops back to False.
        ''' </summary>
        Public Sub SelectTableRelation(ByVal guid As Guid)

            TableRelationIdToSelect = guid
            TableRelationIdmeSelect = guid
            If IsLoading = False Then
                SelectTableRelation()
            End If
        End Sub
        ''' <summary>
        ''' Applies the pending id when data exists and no load runs; if no item matches,
        ''' FirstOrDefault yields Nothing and the selection is cleared. Notifications fire in every
        ''' case, so bindings re-read the selection even when nothing was pending.
        ''' </summary>
        Private Sub SelectTableRelation()

            If TableRelationData.IsNotNull AndAlso TableRelationIdToSelect.IsNotNull AndAlso IsLoading = False Then
                SelectedTableRelation = TableRelationData.FirstOrDefault(Function(tr) tr.TableRelation.TableRelationID = TableRelationIdToSelect)
                ' Assigning Nothing to a Guid gives Guid.Empty, so a later call without a new
                ' request does not pick the same id again.
                TableRelationIdToSelect = Nothing
            End If

            RaisePropertyChanged("SelectedTableRelation")
            RaisePropertyChanged("CanDelete")
        End Sub

#End Region
#Region "Public Functions"
        ''' <summary>
        ''' Loads on the calling thread; Finally resets IsLoading even if GetLinkData throws, in
        ''' which case the selection step is skipped and the exception reaches Refresh. The pending
        ''' selection is applied only after the flag is reset.
        ''' </summary>
        Private Sub RefreshLinkData()
            IsLoading = True
            Try
                TableRelationData = GetLinkData()
            Finally
                IsLoading = False
            End Try
            SelectTableRelation()

        End Sub

        ''' <summary>
        ''' Starts the load on a BackgroundWorker and returns at once; IsLoading is set so that
        ''' SelectTableRelation(guid) calls in the meantime only record their id.
        ''' </summary>
        Private Sub RefreshLinkDataAsync()

            Dim BGW As New BackgroundWorker
            AddHandler BGW.DoWork, AddressOf WorkerRefreshLinkData
            AddHandler BGW.RunWorkerCompleted, AddressOf WorkerRefreshLinkDataCompleted
            BGW.RunWorkerAsync()
            IsLoading = True
        End Sub
        ''' <summary>
        ''' Runs on a worker thread; GetLinkData reads TableRootItems, so the first load may build
        ''' that cache here. An exception thrown here reaches the completed handler through
        ''' e.Result.
        ''' </summary>
        Private Sub WorkerRefreshLinkData(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
            e.Result = GetLinkData()
        End Sub

        ''' <summary>
        ''' This runs on the thread that started the worker. IsLoading must be False before
        ''' SelectTableRelation, which does nothing while loading. If GetLinkData threw, reading
        ''' e.Result rethrows, the error is shown, and Finally still clears IsLoading.
        ''' </summary>
        Private Sub WorkerRefreshLinkDataCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
            Try
                ' TryCast gives Nothing if the result has another type; the TableRelationData
                ' setter then leaves Count as it was.
                TableRelationData = TryCast(e.Result, ObservableCollection(Of TableRelationVM))
                IsLoading = False
                SelectTableRelation()
            Catch ex As Exception
                Fehler.Message.Show(ex)
            Finally
                IsLoading = False
            End Try
        End Sub

        ''' <summary>
        ''' Starts from an empty collection, so a context whose precondition fails, or one not
        ''' listed in the Select Case, yields an empty list rather than Nothing. Each wrapper gets
        ''' the same filter, the same LoadOtherChildren flag and the one cached TableRootItems
        ''' collection.
        ''' </summary>
        Private Function GetLinkData() As ObservableCollection(Of TableRelationVM)
            Dim tcs As New ObservableCollection(Of TableRelationVM)
            Dim TRList As List(Of ManagementData.TableRelation)

            Dim projectManagementDataStoreBl As ManagementShared.ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            Dim tableRelationBl As ManagementShared.TableRelationBL = New ManagementShared.TableRelationBL(projectManagementDataStoreBl.DataStore)


            Select Case ContextType
                Case ContextType.User
                    ' Only the User context passes Groups on as LoadedGroups; the other contexts
                    ' set it to Nothing.
                    If Groups.IsNotEmpty AndAlso User.IsNotNull Then

                        TRList = FilterList(tableRelationBl.GetTableRelations(Me.Groups))

                        tcs = New ObservableCollection(Of TableRelationVM)(TRList.Select(Function(tr) New TableRelationVM(tr) With {.LoadedGroups = Groups,
                                                                                                                                     .IsReadonly = IsTableRelationReadonly(tr, ContextType),
                                                                                                                                     .RelationTypeFilter = Me.RelationTypeFilter,
                                                                                                                                     .LoadOtherChildren = Me.LoadOtherChildren,
                                                                                                                                     .TableRootItems = Me.TableRootItems}).ToList)
                    End If
                Case ContextType.Group

                    ' The Group context needs exactly one group; with none or several, nothing is
                    ' loaded.
                    If Groups.IsNotNull AndAlso Groups.Count = 1 Then

                        TRList = FilterList(tableRelationBl.GetTableRelations(Groups.First))

                        tcs = New ObservableCollection(Of TableRelationVM)(TRList.Select(Function(tr) New TableRelationVM(tr) With {.LoadedGroups = Nothing,
                                                                                                                                     .IsReadonly = IsTableRelationReadonly(tr, ContextType),
                                                                                                                                     .RelationTypeFilter = Me.RelationTypeFilter,
                                                                                                                                     .LoadOtherChildren = Me.LoadOtherChildren,
                                                                                                                                     .TableRootItems = Me.TableRootItems}).ToList)
                    End If

                Case ContextType.GroupFolder

                    If Groups.IsNotNull Then

                        TRList = FilterList(tableRelationBl.GetTableRelations(Groups))

                        tcs = New ObservableCollection(Of TableRelationVM)(TRList.Select(Function(tr) New TableRelationVM(tr) With {.LoadedGroups = Nothing,
                                                                                                                                     .IsReadonly = IsTableRelationReadonly(tr, ContextType),
                                                                                                                                     .RelationTypeFilter = Me.RelationTypeFilter,
                                                                                                                                     .LoadOtherChildren = Me.LoadOtherChildren,
                                                                                                                                     .TableRootItems = Me.TableRootItems}).ToList)
                    End If
                Case ContextType.Admin

                    ' Admin loads every relation regardless of Groups.
                    TRList = FilterList(tableRelationBl.GetTableRelations())

                    tcs = New ObservableCollection(Of TableRelationVM)(TRList.Select(Function(tr) New TableRelationVM(tr) With {.LoadedGroups = Nothing, .IsReadonly = IsTableRelationReadonly(tr, ContextType),
                                                                                        .RelationTypeFilter = Me.RelationTypeFilter,
                                                                                        .LoadOtherChildren = Me.LoadOtherChildren,
                                                                                        .TableRootItems = Me.TableRootItems}).ToList)
            End Select
            projectManagementDataStoreBl = Nothing

            Return tcs
        End Function

        ''' <summary>
        ''' Keeps relations whose RelationType, turned into text, equals one of the filter entries;
        ''' an empty filter keeps all. With two entries, a relation passes if its type text matches
        ''' either one. More than three entries throw NotImplementedException, which the synchronous
        ''' Refresh shows as an error.
        ''' </summary>
        Private Function FilterList(trlist As List(Of ManagementData.TableRelation)) As List(Of ManagementData.TableRelation)
            Select Case RelationTypeFilter.Count
                Case 0
                    Return trlist
                Case 1
                    Return trlist.Select(Function(tr) tr).Where(Function(tr) tr.RelationType.ToString = Me.RelationTypeFilter(0)).ToList
                Case 2
                    Return trlist.Select(Function(tr) tr).Where(Function(tr) tr.RelationType.ToString = Me.RelationTypeFilter(0) _
                                                        Or tr.RelationType.ToString = Me.RelationTypeFilter(1)).ToList
                Case 3
                    Return trlist.Select(Function(tr) tr).Where(Function(tr) tr.RelationType.ToString = Me.RelationTypeFilter(0) _
                                                        Or tr.RelationType.ToString = Me.RelationTypeFilter(1) _
                                                        Or tr.RelationType.ToString = Me.RelationTypeFilter(2)).ToList
                Case Else
                    Throw New System.NotImplementedException
            End Select
        End Function


        ''' <summary>
        ''' In the User context a relation is read-only when IsReadOnly(User) is true or it has
        ''' macros, unless it is the pending TableRelationIdToSelect with at most one macro. In
        ''' every context, table-type links and relations with a non-empty Type are read-only.
        ''' Example: a pending relation with one macro and IsReadOnly False is editable; the same
        ''' relation with two macros is read-only. And and Or do not short-circuit, so every operand
        ''' is evaluated.
        ''' </summary>
        Private Function IsTableRelationReadonly(tr As ManagementData.TableRelation, relationContextType As ContextType) As Boolean
            Select Case relationContextType
                Case ContextType.User
                    Return (((tr.IsReadOnly(Me.User) OrElse tr.Macro.Count > 0) _
                                And Not (tr.TableRelationID = TableRelationIdToSelect _
                                        And tr.Macro.Count <= 1)) _
                                            Or tr.GetTableRelationType = LinkType.Table Or tr.Type.IsNotEmpty)
                Case Else
                    Return tr.GetTableRelationType = LinkType.Table Or tr.Type.IsNotEmpty
            End Select

        End Function

        ''' <summary>
        ''' Errors while adding are shown to the user instead of being passed on to the command.
        ''' </summary>
        Protected Overrides Sub ExecuteAddCommand()
            Try
                AddItem()
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' The new relation comes from CreateTableRelation, is never read-only, and gets
        ''' LoadedGroups only in the User context. Adding to the collection bypasses the
        ''' TableRelationData setter, so Count is updated by hand; selecting the item raises CanAdd
        ''' and CanDelete.
        ''' </summary>
        Protected Overrides Sub AddItem()

            Dim tcs As TableRelationVM
            Dim projectManagementDataStoreBl As ManagementShared.ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL

            tcs = New TableRelationVM(ManagementShared.TableRelationBL.CreateTableRelation) With {.LoadedGroups = If(Me.ContextType = ContextType.User, Me.Groups, Nothing), .IsReadonly = False,
                                                                                                  .RelationTypeFilter = Me.RelationTypeFilter,
                                                                                                  .LoadOtherChildren = Me.LoadOtherChildren, .TableRootItems = Me.TableRootItems}
            TableRelationData.Add(tcs)
            Count = TableRelationData.Count
            SelectedTableRelation = tcs

            projectManagementDataStoreBl = Nothing
        End Sub

        ''' <summary>
        ''' Read-only relations are refused with a message whether or not showmsgs is set; with
        ''' showmsgs the user must also confirm and is told how many macros exist. The store entry
        ''' is deleted before the list item is removed, so a failing store call leaves the list
        ''' unchanged. Every error is shown and swallowed, which lets DeleteCurrentItem go on with
        ''' the next item.
        ''' </summary>
        Public Sub DeleteTableRelation(ByVal selTableRelation As TableRelationVM, showmsgs As Boolean)

            Try
                Dim mes As String
                Dim result As Boolean = True
                Dim macrocount As Integer = selTableRelation.TableRelation.Macro.Count

                If showmsgs Then
                    If selTableRelation.IsReadonly Then
                        mes = String.Format("Sie haben keine Berechtigung, diese Verknüpfung zu löschen!")
                        result = False
                    ElseIf macrocount > 0 Then
                        mes = String.Format("Zu dieser Verknüpfung gibt es {0} MultiEditor/MultiSQL-Makros.{1}Wollen Sie die Verknüpfung wirklich löschen?", macrocount, Environment.NewLine)
                    Else
                        mes = String.Format("Wollen Sie die Verknüpfung wirklich löschen?")
                    End If

                    If result = True Then
                        ' Any answer other than Yes cancels the delete.
                        If ManagementShared.Helper.MessageBoxYesNo(mes, "Warnung", SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) <> MessageBoxResult.Yes Then Exit Sub
                    Else
                        ManagementShared.Helper.MessageBoxOk(mes, "Warnung", SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning)
                        Exit Sub
                    End If
                Else
                    If selTableRelation.IsReadonly Then
                        mes = String.Format("Sie haben keine Berechtigung, diese Verknüpfung zu löschen!")
                        ManagementShared.Helper.MessageBoxOk(mes, "Warnung", SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning)
                        Exit Sub
                    End If
                End If

                Dim projectManagementDataStoreBl As ManagementShared.ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                ' Entity aus Datenbank löschen
                projectManagementDataStoreBl.DeleteTableRelation(selTableRelation.TableRelationId, True)

                ' Von Liste entfernen
                TableRelationData.Remove(selTableRelation)
                ' Remove does not go through the TableRelationData setter, so Count is refreshed
                ' here.
                Count = TableRelationData.Count
                ' The selection is cleared only when it was the deleted item, so a different
                ' selection stays in place.
                If SelectedTableRelation Is selTableRelation Then SelectedTableRelation = Nothing
                ' Raised explicitly although the collection instance is unchanged.
                RaisePropertyChanged("TableRelationData")
                projectManagementDataStoreBl = Nothing

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub
        ''' <summary>
        ''' With several items selected, one confirmation covers them all, and each delete then runs
        ''' without its own prompt or macro warning; read-only items still show a refusal. Otherwise
        ''' the single SelectedTableRelation goes through the full prompts, and with no selection
        ''' nothing happens.
        ''' </summary>
        Protected Overrides Sub DeleteCurrentItem()

            Try
                Dim mes As String

                If SelectedTableRelations.Count > 1 Then
                    mes = String.Format("Wollen Sie die selektierten Elemente wirklich löschen?")
                    If ManagementShared.Helper.MessageBoxYesNo(mes, "Warnung", SharedUI.Windows.TaskDialog.TaskDialogIcon.Warning) <> MessageBoxResult.Yes Then Exit Sub
                    ' DeleteTableRelation removes items from TableRelationData, not from this
                    ' list, so the loop is not disturbed.
                    For Each tab As TableRelationVM In SelectedTableRelations
                        DeleteTableRelation(tab, False)
                    Next

                Else
                    If SelectedTableRelation.IsNotNull Then DeleteTableRelation(SelectedTableRelation, True)
                End If

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Ends a pending edit on the selected item before the list is replaced.
                EndEdit()
                RefreshLinkData()
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Exceptions raised while starting the worker are discarded; errors from the load itself
        ''' reach WorkerRefreshLinkDataCompleted.
        ''' </summary>
        Public Overrides Sub RefreshAsync()
            Try
                EndEdit()
                RefreshLinkDataAsync()
            Catch ex As Exception
            End Try
        End Sub

        Public Sub EndEdit()
            ' Only an item that is currently being edited is ended.
            If SelectedTableRelation.IsNotNull AndAlso SelectedTableRelation.IsEdit Then SelectedTableRelation.EndEdit()
        End Sub

        Protected Overrides Sub Copy()

        End Sub

#End Region

        ''' <summary>
        ''' Filled on first read and not reset in this class, so later loads reuse the same tree.
        ''' </summary>
        Private _TableRootItems As ObservableCollection(Of BaseGroupTreeViewItem)

        Private ReadOnly Property TableRootItems As ObservableCollection(Of BaseGroupTreeViewItem)
            Get
                If _TableRootItems.IsNull Then
                    _TableRootItems = GetTableRootItems()
                End If

                Return _TableRootItems
            End Get
        End Property

        ''' <summary>
        ''' True in every context except User; passed to each TableRelationVM and to GetRootItemsOf.
        ''' </summary>
        Public ReadOnly Property LoadOtherChildren As Boolean
            Get
                Return Me.ContextType <> ContextType.User
            End Get
        End Property

        ''' <summary>
        ''' Always False, so hidden tables are never requested from the group tree helper.
        ''' </summary>
        Public ReadOnly Property LoadHiddenTables As Boolean
            Get
                Return False
            End Get
        End Property


        ''' <summary>
        ''' Outside the User context, or when Groups is Nothing, the full set of root items is
        ''' returned; otherwise only the roots belonging to the current Groups. The helper is
        ''' disposed when the Using block ends, after the collection has been built.
        ''' </summary>
        Private Function GetTableRootItems() As ObservableCollection(Of BaseGroupTreeViewItem)
            Using groupTreeHelper As New GroupTreeHelper(ApplicationInfo.GetInfo.ProjektManagementDataStore)

                If Me.ContextType <> ContextType.User Or Groups.IsNull Then
                    Return groupTreeHelper.GetRootItems(LoadHiddenTables)
                Else

                    Dim groupTreeViewItems As List(Of BaseGroupTreeViewItem) = New List(Of BaseGroupTreeViewItem)()

                    Dim observableCollection As ObservableCollection(Of BaseGroupTreeViewItem) = New ObservableCollection(Of BaseGroupTreeViewItem)(groupTreeHelper.GetRootItemsOf(Me.Groups,
                                                                                                             groupTreeViewItems,
                                                                                                             LoadHiddenTables,
                                                                                                             LoadOtherChildren))

                    Return observableCollection
                End If
            End Using
        End Function
    End Class
End Namespace
