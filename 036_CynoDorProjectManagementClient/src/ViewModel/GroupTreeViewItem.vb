' View model for one group node in a tree: it wraps a Group entity, fills Children with
' TableTreeViewItem nodes built from the group's tables, and derives name, icons, access state and
' validity from data-store business-layer queries, caching most of them in private fields. Setting
' ConfigFileName or ApplicationFileName resolves the input against the program root path read from
' the data store, rejects files outside that root with an error dialog, and stores a path relative
' to it. An accepted config file is imported into the Group through GroupInitBL, after which the
' children are rebuilt. Every PropertyChanged raised by the wrapped Group is saved at once, and
' check-state changes are passed up to a GroupFolderTreeViewItem parent.
Imports System.IO
Imports System.Windows
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel
Imports System.ComponentModel
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.SharedUI.Windows.TaskDialog
Imports CynoDor.Shared.Tools

Namespace ViewModel

''' <summary>
''' Equality and sorting go by Id only, which is the wrapped group's GroupID, or Guid.Empty when
''' there is no group.
''' </summary>
Public Class GroupTreeViewItem
    Inherits BaseGroupTreeViewItem
    Implements IComparable(Of GroupTreeViewItem), IComparable
#Region " Constructors "
    ''' <summary>
    ''' Leaves Group as Nothing, so IsEmptyItem is True and Name returns EmptyItemName unless
    ''' CheckGroup is set.
    ''' </summary>
    Public Sub New()
        AliasName = String.Empty
    End Sub
    Public Sub New(ByVal grp As Group, ByVal load As Boolean)
        AliasName = String.Empty
        Group = grp
        ' Group is assigned first because LoadChildren exits at once while Group is Nothing.
        If load Then
            Children.Clear()
            LoadChildren()
        End If
    End Sub
    Public Sub New(ByVal grp As Group, ByVal parentGroupFolder As GroupFolderTreeViewItem)
        MyBase.New(parentGroupFolder, True)
        AliasName = String.Empty
        Group = grp
    End Sub
    ''' <summary>
    ''' Builds a node for a group that has no Group object: with CheckGroup True and Group Nothing,
    ''' Name returns DelgroupName, GroupExists is False and TableState resolves to Missing.
    ''' </summary>
    Public Sub New(ByVal groupName As String, ByVal groupCollectionTreeViewItem As BaseTreeViewItem, usr As User)
        MyBase.New(groupCollectionTreeViewItem, True)
        AliasName = String.Empty
        ' The suffix is added before the name is stored, so DelgroupName already carries it.
        groupName = groupName & " (Gelöscht)"
        DelgroupName = groupName
        ' TableState only runs the access queries when this id is non-empty.
        GroupCollectionId = groupCollectionTreeViewItem.Id
        ' CheckGroup makes Name, GroupExists, GroupRightExists and TableState take access into
        ' account.
        CheckGroup = True
        User = usr
    End Sub
    ''' <summary>
    ''' TableState checks User first and uses usergrp only when User is Nothing.
    ''' </summary>
    Public Sub New(ByVal grp As Group, ByVal groupCollectionTreeViewItem As BaseTreeViewItem, usr As User, usergrp As UserGroup)
        MyBase.New(groupCollectionTreeViewItem, True)
        AliasName = String.Empty
        Group = grp
        GroupCollectionId = groupCollectionTreeViewItem.Id
        CheckGroup = True
        User = usr
        UserGroup = usergrp
    End Sub
#End Region

#Region " Properties "
    Public Overrides Property AliasName As String
    Private Property Refreshing As Boolean
    ''' <summary>
    ''' Passes through to Group.Order; reads give -1 without a group and writes are dropped.
    ''' </summary>
    Public Overrides Property Order As Integer
        Get
            If ObjectExtensions.IsNull(Group) Then Return -1
            Return Group.Order
        End Get
        Set(value As Integer)
            If ExtensionFunctions.IsNotNull(Group) Then
                Group.Order = value
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Hierarchy As Integer = 2
    Public Property CheckGroup As Boolean
    ''' <summary>
    ''' A group node made only to hold search hits (tables) of the group.
    ''' </summary>
    Public Property IsVirtualGroup As Boolean
    Private WithEvents _group As Group
    Public Property Group As Group
        Get
            If ObjectExtensions.IsNull(_group) Then
                If (GroupCollectionId <> Guid.Empty) Then
                    _group = Nothing
                End If
            Else
                Return _group
            End If
            Return _group
        End Get
        Set(value As Group)
            ' Calling the CanModify setter does not set _canModifyInitialized, so the first read
            ' of CanModify still recomputes it through SetCanModify.
            _group = value
            CanModify = True
            RaisePropertyChanged("Group")
            ' Order is raised as well because its value comes from the Group.
            RaisePropertyChanged("Order")
        End Set
    End Property

    Public Property DelgroupName As String
    Private _groupCollectionId As Guid
    Public Property GroupCollectionId As Guid
        Get
            Return _groupCollectionId
        End Get
        Set(value As Guid)
            _groupCollectionId = value
            RaisePropertyChanged("GroupCollectionId")
        End Set
    End Property
    Private _groupCollection As GroupCollection
    Public Property GroupCollection As GroupCollection
        Get
            Return _groupCollection
        End Get
        Set(value As GroupCollection)
            _groupCollection = value
            RaisePropertyChanged("GroupCollection")
        End Set
    End Property
    Public ReadOnly Property IconFileName As String
        Get
            Return "/CynoDor.Management;component/Images/book_open.png"
        End Get
    End Property

    Private _imageSource As String
    ''' <summary>
    ''' Every read runs a fresh GetGroupUserState query. Write and Modify get their own icons, while
    ''' Administrator and any other state get the open-book icon. The getter returns Nothing while
    ''' ImgeSourceVisibility is Collapsed or while User or Group is missing.
    ''' </summary>
    Public Property ImgeSource As String
        Get

            If ImgeSourceVisibility = Visibility.Collapsed Then Return Nothing

            Using dataStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                If (User IsNot Nothing AndAlso Group IsNot Nothing) Then
                    Dim userState = dataStore.GetGroupUserState(User.UserID, Group.GroupID)
                    If userState = GroupUserState.Administrator Then
                        _imageSource = "/CynoDor.Management;component/Images/book_open.png"
                    ElseIf userState = GroupUserState.Write Then
                        _imageSource = "/CynoDor.Management;component/Images/edit.png"
                    ElseIf userState = GroupUserState.Modify Then
                        _imageSource = "/CynoDor.Management;component/Images/modify.png"
                    Else
                        _imageSource = "/CynoDor.Management;component/Images/book_open.png"
                    End If
                Else
                    Return Nothing
                End If
            End Using

            Return _imageSource
        End Get
        Set(value As String)
            ' A stored value is replaced by the query result on the next read whenever both User
            ' and Group are set.
            If value IsNot Nothing Then _imageSource = value
            RaisePropertyChanged("ImgeSource")
        End Set
    End Property
    Protected Overrides Function GetIsChecked() As Boolean?
        Return _isChecked
    End Function
    ''' <summary>
    ''' Groups without a GroupFolder only store the value and notify. Groups inside a folder also
    ''' re-verify the parent folder, with updateChildren True only for a non-null value.
    ''' </summary>
    Protected Overloads Overrides Sub SetIsChecked(ByVal value As Boolean?)
        If Group.GroupFolder Is Nothing Then
            Me.SetIsChecked(value, True)
        Else
            Me.SetIsChecked(value, ExtensionFunctions.IsNotNull(value), True)
        End If
    End Sub

    ''' <summary>
    ''' Has no equality check and no parent update; updateChildren is not read here.
    ''' </summary>
    Protected Friend Overloads Sub SetIsChecked(ByVal value As Boolean?, ByVal updateChildren As Boolean)
        _isChecked = value
        RaisePropertyChanged("IsChecked")
    End Sub

    Protected Friend Overloads Overrides Sub SetIsChecked(ByVal value As Boolean?, ByVal updateChildren As Boolean, ByVal updateParent As Boolean)
        ' On Boolean? values, = gives Nothing when either side is Nothing, and If treats that as
        ' False. So setting Nothing over Nothing still runs the full body, while a repeated True
        ' or False exits early.
        If value = _isChecked Then
            Exit Sub
        End If
        _isChecked = value
        ' Only a GroupFolderTreeViewItem parent is asked to re-verify its check state.
        If updateParent AndAlso TypeOf (Parent) Is GroupFolderTreeViewItem Then
            CType(Parent, GroupFolderTreeViewItem).VerifyCheckStateAsync()
        End If
        RaisePropertyChanged("IsChecked")
    End Sub

    Public ReadOnly Property GroupExists As Boolean
        Get
            If CheckGroup Then Return ExtensionFunctions.IsNotNull(Group)
            Return True
        End Get
    End Property
    Private _isValid As Boolean?
    ''' <summary>
    ''' Computed once on first read: it starts as True and turns False at the first table whose
    ''' TableExists is False. A Nothing query result leaves it True. The cache lasts until the
    ''' setter or RefreshIsValid changes _isValid.
    ''' </summary>
    Public Property IsValid As Boolean
        Get
            If Not (_isValid.HasValue) Then
                _isValid = True
                Using dataStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    Dim tables As IQueryable(Of Table) = dataStore.GetTables(Group)
                    If tables IsNot Nothing Then
                        For Each tbl As Table In tables
                            If Not (tbl.TableExists) Then
                                _isValid = False
                                Exit For
                            End If
                        Next
                    End If
                End Using
            End If
            Return _isValid
        End Get
        Set(value As Boolean)
            _isValid = value
            RaisePropertyChanged(Function() IsValid)
        End Set
    End Property
    Public ReadOnly Property GroupRightExists As Boolean
        Get
            ' False only when CheckGroup is set and TableState resolves to NoAccess.
            If CheckGroup Then Return (TableState <> TableStateEnum.NoAccess)
            Return True
        End Get
    End Property
    Private _TableState As TableStateEnum
    ''' <summary>
    ''' Computed once and kept for the life of the node, because nothing in this class resets
    ''' _TableState to Unkown. Without a Group it is Missing, and without a collection id it is
    ''' Accessable. Otherwise a direct GroupUser row or a matching GroupUserGroup for User makes it
    ''' Accessable, with NoAccess as the other result. When User is Nothing, the same user-group
    ''' check runs for UserGroup, and it is Missing if both are absent.
    ''' </summary>
    Private ReadOnly Property TableState As TableStateEnum
        Get
            If _TableState = TableStateEnum.Unkown Then
                If CheckGroup Then '(gelöschte gruppen ausgrauen, abfrage solte nur bei änderungen gemacht werden)
                    Using dataStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                        If (ObjectExtensions.IsNull(Group)) Then
                            _TableState = TableStateEnum.Missing
                        ElseIf (GroupCollectionId <> Guid.Empty AndAlso ExtensionFunctions.IsNotNull(Group)) Then
                            ' Side effect: loads GroupCollection and raises its change
                            ' notification while the state is being evaluated.
                            GroupCollection = dataStore.GetGroupCollection(GroupCollectionId)
                            If ExtensionFunctions.IsNotNull(User) Then
                                Dim grpUser As GroupUser = dataStore.GetGroupUser(User.UserID, Group.GroupID)
                                If ExtensionFunctions.IsNotNull(grpUser) Then
                                    _TableState = TableStateEnum.Accessable
                                Else

                                    'hier prüfen ob sich über eine usergroup ein zugriff ergibt
                                    Dim grpUserGroup As GroupUserGroup = dataStore.GetGroupUserGroups(User, Group.GroupID)
                                    If ExtensionFunctions.IsNotNull(grpUserGroup) Then
                                        _TableState = TableStateEnum.Accessable
                                    Else
                                        _TableState = TableStateEnum.NoAccess
                                    End If
                                End If
                            Else
                                If ExtensionFunctions.IsNotNull(UserGroup) Then
                                    'hier prüfen ob sich über eine usergroup ein zugriff ergibt
                                    Dim grpUserGroup As GroupUserGroup = dataStore.GetGroupUserGroups(UserGroup, Group.GroupID)
                                    If ExtensionFunctions.IsNotNull(grpUserGroup) Then
                                        _TableState = TableStateEnum.Accessable
                                    Else
                                        _TableState = TableStateEnum.NoAccess
                                    End If
                                Else
                                    _TableState = TableStateEnum.Missing
                                End If
                            End If
                        Else
                            _TableState = TableStateEnum.Accessable
                        End If
                    End Using
                Else
                    _TableState = TableStateEnum.Accessable
                End If
            End If
            Return _TableState
        End Get
    End Property
    Public Overrides ReadOnly Property ImgSource As String
        Get
            ' And evaluates both operands; both are plain property reads.
            If (IsEmptyItem And (Not (CheckGroup))) Then Return Nothing
            Return "pack://application:,,,/CynoDor.Management;component/Images/layergroup.png"
        End Get
    End Property
    ''' <summary>
    ''' Each read opens a data store and queries the file-path entry, so setters that use this
    ''' several times query it several times.
    ''' </summary>
    Public ReadOnly Property CynoDorRootPath As String
        Get
            Using dataStore As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                Return dataStore.GetFilePath("Programmpfad").NetworkPath.ToString
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Gives the folder part of ConfigFileName under the root when that file exists there, for
    ''' example "sub\a.gcf" gives root\sub\. Otherwise it gives root\gcf. Replace removes every
    ''' occurrence of the file-name text, not just the last one.
    ''' </summary>
    Public ReadOnly Property CynoDorRootGcfPath As String
        Get
            If ExtensionFunctions.IsNotNull(Group.ConfigFileName) Then
                Dim str As String = Group.ConfigFileName
                Dim fileName As String = Path.GetFileName(Group.ConfigFileName)
                Dim replaceName As String = str.Replace(fileName, "")
                If File.Exists(Path.Combine(CynoDorRootPath, str)) Then
                    Return Path.Combine(CynoDorRootPath, replaceName)
                End If
            End If
            Return Path.Combine(CynoDorRootPath, "gcf")
        End Get
    End Property

    ''' <summary>
    ''' With CheckGroup set, the first read triggers the TableState queries.
    ''' </summary>
    Public Overrides Property Name As String
        Get
            If CheckGroup Then
                If ExtensionFunctions.IsNotNull(Group) AndAlso (TableState <> TableStateEnum.NoAccess) Then
                    Return Group.Name
                ElseIf ExtensionFunctions.IsNotNull(Group) AndAlso TableState = TableStateEnum.NoAccess Then
                    ' The name is trimmed before the suffix is added.
                    Return Group.Name.Trim & " (Kein Zugriff)"
                Else
                    Return DelgroupName
                End If
            Else
                If (ObjectExtensions.IsNull(Group)) Then Return BaseTreeViewItem.EmptyItemName
                Return Group.Name
            End If
        End Get
        Set(value As String)
            ' Blank names are ignored, so a group cannot be renamed to empty through this setter.
            If ExtensionFunctions.IsNotNull(Group) And value.IsNotEmpty Then
                Group.Name = value
                RaisePropertyChanged("Name")
            End If
        End Set
    End Property

    Public ReadOnly Property NameDebug As String
        Get
            Return String.Format("{0} [{1}]", Name, Order)
        End Get
    End Property
    ''' <summary>
    ''' Every empty item gets Guid.Empty, so empty items count as equal to each other and sort
    ''' together.
    ''' </summary>
    Public Overrides ReadOnly Property Id As Guid
        Get
            If ObjectExtensions.IsNull(Group) Then Return Guid.Empty
            Return Group.GroupID
        End Get
    End Property
    Public Property ApplicationFileName As String
        Get
            Return Group.ApplicationFileName
        End Get
        Set(value As String)
            ' Nothing is ignored. A trimmed value that differs goes through
            ' SetApplicationFileName, which returns Nothing for blank input and the old value when
            ' the file is rejected. The notification is raised in every other case.
            If value Is Nothing Then Exit Property
            value = value.Trim
            If Group.ApplicationFileName <> value Then
                Group.ApplicationFileName = SetApplicationFileName(value, Group.ApplicationFileName)
            End If
            RaisePropertyChanged("ApplicationFileName")
        End Set
    End Property
    Public Property ConfigFileName As String
        Get
            Return Group.ConfigFileName
        End Get
        Set(value As String)
            If ExtensionFunctions.IsNotNull(value) Then
                value = value.Trim
            End If

            ' Skips unchanged input, including the absolute form of the stored relative path. For
            ' example, stored "x.gcf" and input root\x.gcf cause no re-import.
            If Group.ConfigFileName <> value AndAlso (Group.ConfigFileName.IsEmpty OrElse Path.Combine(CynoDorRootPath, Group.ConfigFileName) <> value) Then
                Group.ConfigFileName = SetConfigFileName(value, Group.ConfigFileName)
            End If

            ' When no application is set and the config passes the GroupInitBL check, the setter
            ' looks for root\<ApplicationName>.mbx named inside the config file.
            If Group.ApplicationFileName.IsEmpty = True AndAlso Group.ConfigFileName.IsNotEmpty = True AndAlso GroupInitBL.IsAlkisOrAlk(Group.ConfigFileName) = False Then
                Dim raGcfFileName = Path.Combine(CynoDorRootPath, Group.ConfigFileName)
                If File.Exists(raGcfFileName) Then
                    Dim gcf As New Gcf(raGcfFileName)
                    Dim programName As String = String.Format("{0}.mbx", gcf.ApplicationName)
                    Dim raMbxFileName = Path.Combine(CynoDorRootPath, programName)
                    If File.Exists(raMbxFileName) Then
                        ' Assigned through the property so that the path is turned into a relative
                        ' one and the change is notified.
                        ApplicationFileName = raMbxFileName
                    End If
                End If
            End If

            RaisePropertyChanged("ConfigFileName")
            ' Children are rebuilt on every set, because an import may have changed the group's
            ' tables.
            RefreshChildrenLoad()
        End Set
    End Property
    Private _canModifyInitialized As Boolean
    Private _canModify As Boolean
    ''' <summary>
    ''' Computed lazily on the first read through SetCanModify.
    ''' </summary>
    Public Property CanModify As Boolean
        Get
            If _canModifyInitialized = False Then
                SetCanModify()
                _canModifyInitialized = True
            End If
            Return _canModify
        End Get
        Set(value As Boolean)
            _canModify = value
            RaisePropertyChanged("CanModify")
        End Set
    End Property
    Public ReadOnly Property ApplicationEnabled As Boolean
        Get
            Return SetApplicationEnabled(Group.ConfigFileName)
        End Get
    End Property
    Public Overrides ReadOnly Property IsEmptyItem As Boolean
        Get
            Return ObjectExtensions.IsNull(Group)
        End Get
    End Property

    Public Function SetApplicationEnabled(valConfigFileName As String) As Boolean
        If GroupInitBL.IsAlkisOrAlk(valConfigFileName) Then Return False
        Return True
    End Function
#End Region

#Region " Methods "
    ''' <summary>
    ''' Expects every child to be a TableTreeViewItem, since the casts fail otherwise. True when the
    ''' item's Order is above the smallest Table.Order among mappable children. For example, with
    ''' orders 1, 2 and 3, only the items at 2 and 3 can move up.
    ''' </summary>
    Public Overrides Function CanChildMoveUp(item As BaseTreeViewItem) As Boolean
        If ObjectExtensions.IsNull(item) OrElse ObjectExtensions.IsNull(Children) Then Return False
        If Not DirectCast(item, TableTreeViewItem).Mappable Then Return False

        Dim minOrder = Children.Where(Function(t) CType(t, TableTreeViewItem).Mappable).Select(Function(t) CType(t, TableTreeViewItem).Table.Order)
        If minOrder.Count > 0 Then

            Return (item.Order > minOrder.Min)
        Else
            Return False
        End If
    End Function
    Public Overrides Function CanChildMoveDown(item As BaseTreeViewItem) As Boolean
        If ObjectExtensions.IsNull(item) OrElse ObjectExtensions.IsNull(Children) Then Return False
        If Not DirectCast(item, TableTreeViewItem).Mappable Then Return False
        ' Uses list position rather than Order: with three children, the item at index 1 gives 1 <
        ' 2, which is True. Trailing non-mappable children still count as positions below it.
        Return (Children.IndexOf(item)) < Children.Count - 1
    End Function
    Public Overloads Function Equals(ByVal item As GroupTreeViewItem) As Boolean
        If Object.ReferenceEquals(Nothing, item) Then
            Return False
        ElseIf Object.ReferenceEquals(Me, item) Then
            Return True
        Else
            ' Two different nodes wrapping the same GroupID are equal.
            Return item.Id = Id
        End If
    End Function
    Public Overrides Function Equals(obj As Object) As Boolean
        Return ExtensionFunctions.IsNotNull(TryCast(obj, GroupTreeViewItem)) AndAlso Equals(DirectCast(obj, GroupTreeViewItem))
    End Function
    Public Function CompareTo(item As GroupTreeViewItem) As Integer Implements IComparable(Of GroupTreeViewItem).CompareTo
        ' Sorts by Guid value, not by display order.
        Return (Id.CompareTo(item.Id))
    End Function
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        ' CType throws InvalidCastException when obj is not a GroupTreeViewItem.
        Dim other As GroupTreeViewItem = CType(obj, GroupTreeViewItem)
        Return (Id.CompareTo(other.Id))
    End Function

    ''' <summary>
    ''' Only GroupUserState.Modify grants modification, and Administrator does not. The result is
    ''' written through the CanModify setter, so reading CanModify the first time raises its change
    ''' notification.
    ''' </summary>
    Private Sub SetCanModify()
        If Group IsNot Nothing AndAlso User IsNot Nothing Then
            Dim userState = Group.GetGroupUserState(User)
            If userState = GroupUserState.Modify Then
                CanModify = True
            Else
                CanModify = False
            End If

        Else
            CanModify = False
        End If
    End Sub

    Private Sub RefreshChildren()
        RaisePropertyChanged("Children")
    End Sub

    ''' <summary>
    ''' Full rebuild from the store followed by a Children notification.
    ''' </summary>
    Public Sub RefreshChildrenLoad()
        Children.Clear()
        LoadChildren()
        RefreshChildren()
    End Sub
    ''' <summary>
    ''' Boolean? logic, traced case by case. True with True returns early. True with False sets
    ''' False without notification. A cached False, or an uncomputed Nothing with either value,
    ''' resets to Nothing and notifies, because Nothing &lt;&gt; False gives Nothing and If treats
    ''' that as False. The next IsValid read then recomputes the value.
    ''' </summary>
    Public Sub RefreshIsValid(value As Boolean)
        If _isValid AndAlso value Then Return
        If _isValid <> False AndAlso value = False Then
            _isValid = False
        Else
            _isValid = Nothing
            RaisePropertyChanged(Function() IsValid)
        End If
    End Sub

    Public Sub RefreshChildrenAfterCheck()
        ' The flag blocks re-entry while children are being rebuilt and reselected, and Finally
        ' clears it even when the reload throws.
        If Refreshing Then Return
        Refreshing = True
        Try
            ' Acts only when a child is selected; otherwise nothing is reloaded.
            Dim tblTreeViewItem As TableTreeViewItem = Children.Cast(Of TableTreeViewItem).Where(Function(t) t.IsSelected = True).FirstOrDefault
            If ExtensionFunctions.IsNotNull(tblTreeViewItem) Then
                Dim newTblTreeViewItem As TableTreeViewItem
                Try
                    Children.Clear()
                Catch ex As Exception

                End Try

                LoadChildren()
                ' Reselects by Name, so the first match wins when names repeat. Log messages move
                ' over to the new node.
                newTblTreeViewItem = Children.Cast(Of TableTreeViewItem).Where(Function(t) t.Name = tblTreeViewItem.Name).FirstOrDefault
                If ExtensionFunctions.IsNotNull(newTblTreeViewItem) Then
                    newTblTreeViewItem.IsSelected = True
                    newTblTreeViewItem.LogMessages = tblTreeViewItem.LogMessages
                End If
                RefreshChildren()
            End If
        Finally
            Refreshing = False
        End Try

    End Sub
    ''' <summary>
    ''' Numbers mappable children 1, 2, 3 and so on in list order and skips non-mappable ones. For
    ''' [A mappable, B not, C mappable], A gets idx 0 + 1 = 1, B lowers the offset to 0, and C gets
    ''' 2 + 0 = 2. firstOrder is not read.
    ''' </summary>
    Public Overrides Sub UpdateChildrenOrder(Optional firstOrder As Integer = 1)

        Using appService As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            Dim order = 1
            For idx As Integer = 0 To Children.Count - 1
                Dim item As TableTreeViewItem = CType(Children(idx), TableTreeViewItem)

                If item.Mappable = False Then
                    order -= 1
                    Continue For
                End If

                Dim tblOrder As Integer = idx + order


                ' Non-mappable children skip this reparenting step.
                If item.Parent IsNot Me Then item.Parent = Me
                ' Only changed orders are written, and all of them are saved in one SaveChanges
                ' after the loop.
                If item.Order = tblOrder Then Continue For

                Dim tbl = appService.GetTable(item.Table.TableID)
                tbl.Order = tblOrder
                item.Order = tbl.Order
            Next
            appService.SaveChanges()
        End Using
        RaisePropertyChanged("Children")
    End Sub
    Protected Overrides Sub LoadChildren()
        If (ObjectExtensions.IsNull(Group)) Then Exit Sub

        Dim grpCount As Integer
        Dim storedGroup As Group

        Using dataStore As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
            ' Exactly one stored match makes it read the group fresh from the store, with tables
            ' and column info lazy-loaded. Any other count falls back to the in-memory
            ' Group.Table.
            grpCount = dataStore.Group.Where(Function(g) g.GroupID = Group.GroupID).Count
            If grpCount = 1 Then
                storedGroup = dataStore.Group.Where(Function(g) g.GroupID = Group.GroupID).Select(Function(g) g).First
                storedGroup.Table.LazyLoad
                For Each tbl As Table In storedGroup.Table.OrderBy(Function(t) t.Order).ThenBy(Function(t) t.DisplayName).Select(Function(t) t)
                    tbl.ColumnInfo.LazyLoad
                    ' Not binds tighter than Or, so a table is added when it is not hidden (Hide
                    ' Nothing counts as not hidden) or when LoadHiddenTables is set. Tables are
                    ' sorted by Order, then DisplayName.
                    If Not tbl.Hide.GetValueOrDefault Or LoadHiddenTables Then Children.Add(New TableTreeViewItem(tbl, Me))
                Next
            Else
                For Each tbl As Table In Group.Table.OrderBy(Function(t) t.Order).ThenBy(Function(t) t.DisplayName).Select(Function(t) t)
                    If Not tbl.Hide.GetValueOrDefault Or LoadHiddenTables Then Children.Add(New TableTreeViewItem(tbl, Me))
                Next
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Blank input returns Nothing. A name that exists under the root becomes absolute, and paths
    ''' under the root come back relative, so "tool.mbx" gives root\tool.mbx and then "tool.mbx".
    ''' Paths outside the root show an error dialog and return defVAl unchanged.
    ''' </summary>
    Public Function SetApplicationFileName(fileName As String, defVAl As String) As String
        fileName = fileName.Trim
        If String.IsNullOrEmpty(fileName) Then
            Return Nothing
        End If
        Dim raAppFilename = Path.Combine(CynoDorRootPath, fileName)
        If (File.Exists(raAppFilename)) Then
            fileName = raAppFilename
        End If

        If fileName.StartsWithPath(CynoDorRootPath) Then
            Return InOut.GetRelativePath(fileName, CynoDorRootPath)
        Else
            Dim msg As String = String.Format("Die Anwendung {1} befindet sich nicht im CynoDor Programmpfad.{0}Bitte eine Anwendung aus dem CynoDor Programmpfad auswählen.", Environment.NewLine, Path.GetFileName(fileName))
            Helper.MessageBoxOk(msg, TaskDialogIcon.Error)
            Return defVAl
        End If
    End Function
    Public Function SetConfigFileName(fileName As String, defVal As String) As String
        ' Unlike SetApplicationFileName, a Nothing input is accepted here and treated as empty.
        fileName = If(fileName, String.Empty).Trim
        If String.IsNullOrEmpty(fileName) Then Return Nothing

        Dim raGcFilename = Path.Combine(CynoDorRootPath, fileName)    'nach Änderung auf MOSS ist die gcf nicht mehr in gcf sondern direkt im programmpfad untergebracht
        If (File.Exists(raGcFilename)) Then
            fileName = raGcFilename
        End If
        If (Not (fileName.StartsWithPath(CynoDorRootPath))) Then
            Dim msg As String = String.Format("Die Konfigurationsdatei {1} befindet sich nicht im{0}CynoDor Programmpfad.{0}Bitte eine Konfiguration aus dem CynoDor Programmpfad auswählen.", Environment.NewLine, (Path.GetFileName(fileName).Highlight))
            Helper.MessageBoxOk(msg, TaskDialogIcon.Error)
            Return defVal
        End If
        Dim grpInitBl As New GroupInitBL
        ' The import runs before the caller stores the new name in Group.ConfigFileName, and only
        ' for files accepted under the root.
        grpInitBl.ImportGcf(fileName, Group)
        Return InOut.GetRelativePath(fileName, CynoDorRootPath)
    End Function

    ''' <summary>
    ''' Uses the same resolution as SetConfigFileName but shows no dialog. It does nothing when the
    ''' name is empty or outside the root, and it neither changes ConfigFileName nor reloads the
    ''' children.
    ''' </summary>
    Public Sub ReImportGcf()
        Dim gcfFile As String
        gcfFile = Group.ConfigFileName
        If Not (String.IsNullOrEmpty(gcfFile)) Then
            Dim gcfGcFilename = Path.Combine(CynoDorRootPath, gcfFile)    'nach Änderung auf MOSS ist die gcf nicht mehr in gcf sondern direkt im programmpfad untergebracht
            If (File.Exists(gcfGcFilename)) Then
                gcfFile = gcfGcFilename
            End If
            If (gcfFile.StartsWithPath(CynoDorRootPath)) Then
                Dim grpInitBl As New GroupInitBL
                grpInitBl.ImportGcf(gcfFile, Group)
            End If
        End If
    End Sub


    Private Enum TableStateEnum
        ''' <summary>
        ''' Unkown is the enum's default value, so a new node starts with its state not yet
        ''' computed.
        ''' </summary>
        Unkown
        Accessable
        NoAccess
        Missing
    End Enum

    ''' <summary>
    ''' Each Group property change is saved with a data store opened for that change alone. Errors
    ''' are shown to the user and not rethrown.
    ''' </summary>
    Private Sub GroupPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles _group.PropertyChanged
        Try
            Using dataStore As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                Dim appService As New ProjektManagementDataStoreBL(dataStore)
                appService.SaveGroupChanges(Group, False)
            End Using
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Public Sub SetParent(ByVal tvi As TreeViewItemViewModel)
        Parent = tvi
    End Sub

#End Region

End Class

End Namespace
