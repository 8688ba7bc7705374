' Tree node that shows one group's access level for a user group and keeps it in step with the
' stored GroupUserGroup row. Assigning GroupUserGroup fills in Group and UserGroup if they are
' missing, maps the stored UserStatus onto three chained flags, then subscribes to the entity so
' that later UserStatus changes are written back through a separate data store. The flags cascade:
' Modify implies Write, Write implies Read, and clearing a lower level clears the higher ones.
' Every flag setter ends in SetUserStatus, which turns the flags back into a single UserStatus.
' Children are the users of the user group.
Imports UserStatus = CynoDor.Project.ManagementData.GroupUserState
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
Public Class GroupUserGroupRightsTreeViewItem : Inherits GroupTreeViewItem

    Public Sub New()
    End Sub

    Private _groupUserGroup As GroupUserGroup

    Public Property GroupUserGroup As GroupUserGroup
        Get
            Return _groupUserGroup
        End Get
        Set(value As GroupUserGroup)
            Me._groupUserGroup = value

            ' Group and UserGroup are only taken from the entity when they are not already set, so
            ' values assigned beforehand win.
            If Me.Group Is Nothing Then
                value.GroupReference.LazyLoad()
                Me.Group = value.Group
            End If

            If Me.UserGroup Is Nothing Then
                value.UserGroupReference.LazyLoad()
                Me.UserGroup = value.UserGroup
            End If

            ' Flags are set from the stored status before the PropertyChanged handler is attached,
            ' so the status that SetUserStatus writes back during this refresh does not trigger a
            ' save. Every assignment attaches another handler to the new value.
            RefreshGroupUserStatus()
            AddHandler value.PropertyChanged, AddressOf GroupUserGroupPropertyChanged
            Me.RaisePropertyChanged("GroupUserGroup")
        End Set
    End Property

    Private _fontStyle As System.Windows.FontStyle
    Public Property FontStyle As System.Windows.FontStyle
        Get
            Return Me._fontStyle
        End Get

        Set(value As System.Windows.FontStyle)
            Me._fontStyle = value
            Me.RaisePropertyChanged("FontStyle")
        End Set
    End Property

    Private _statusWrite As Boolean
    Private _statusModify As Boolean

    ''' <summary>
    ''' Read access is always reported. Setting False clears Write and, through Write, Modify.
    ''' </summary>
    Public Property StatusRead As Boolean
        Get
            Return True
        End Get

        Set(value As Boolean)
            If value = False Then
                Me.StatusWrite = False
            End If
            Me.SetUserStatus()
            Me.RaisePropertyChanged("StatusRead")
        End Set
    End Property


    Public Property StatusWrite As Boolean
        Get
            Return Me._statusWrite
        End Get

        Set(value As Boolean)
            ' The field is stored before cascading so that the SetUserStatus calls inside the
            ' nested setters already see the new value. Setting False also clears Modify.
            Me._statusWrite = value
            If value = True Then
                Me.StatusRead = True
            Else
                Me.StatusModify = False
            End If
            Me.SetUserStatus()
            Me.RaisePropertyChanged("StatusWrite")
        End Set
    End Property

    Public Property StatusModify As Boolean
        Get
            Return Me._statusModify
        End Get

        Set(value As Boolean)
            ' Example: StatusModify = True sets _statusModify, then StatusWrite = True, then
            ' StatusRead = True. The innermost SetUserStatus already writes Ändern.
            Me._statusModify = value
            If value = True Then
                Me.StatusWrite = True
            End If
            Me.SetUserStatus()
            Me.RaisePropertyChanged("StatusModify")
        End Set
    End Property

    ''' <summary>
    ''' Shows the node in italics while it is disabled and in normal style otherwise. Other property
    ''' changes are ignored.
    ''' </summary>
    Private Sub GroupUserGroupRightsTreeViewItemPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles Me.PropertyChanged
        Try
            Select Case e.PropertyName
                Case "IsEnabled"
                    If Me.IsEnabled Then
                        Me.FontStyle = System.Windows.FontStyles.Normal
                    Else
                        Me.FontStyle = System.Windows.FontStyles.Italic
                    End If
                Case Else
                    Return
            End Select
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub GroupUserGroupPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            Select Case e.PropertyName
                Case "UserStatus"
                    ' Looks up the stored row by its ID in a newly opened store, copies the
                    ' in-memory UserStatus onto it and saves. First throws if the row is missing,
                    ' and any error is shown through Fehler.Message.Show instead of propagating.
                    Using DB As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                        Dim storedGroupUserGroup As GroupUserGroup = (From gu As GroupUserGroup In DB.GroupUserGroup Where gu.GroupUserGroupID = Me.GroupUserGroup.GroupUserGroupID Select gu).First()
                        storedGroupUserGroup.UserStatus = Me.GroupUserGroup.UserStatus
                        DB.SaveChanges()
                    End Using
                Case Else
                    Return
            End Select
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Requires UserGroup to be set. Adds one UserTreeViewItem for each user the store returns for
    ''' that user group.
    ''' </summary>
    Protected Overrides Sub LoadChildren()

        Using DB As Project.Management.Shared.ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            Dim users As IEnumerable(Of User) = DB.GetUserFromUserGroup(Me.UserGroup.UserGroupID)
            Dim usr As User
            For Each usr In users
                Me.Children.Add(New UserTreeViewItem With {
                                .User = usr})
            Next
        End Using

    End Sub

    Private Sub RefreshGroupUserStatus()
        If Me.GroupUserGroup Is Nothing Then Return

        ' Any other status value leaves all flags as they are.
        Select Case Me.GroupUserGroup.UserStatus
            Case UserStatus.Lesen
                Me.StatusRead = True
            Case UserStatus.Schreiben
                Me.StatusWrite = True
            Case UserStatus.Ändern
                Me.StatusModify = True
        End Select
    End Sub

    Private Sub SetUserStatus()
        If Me.GroupUserGroup Is Nothing Then Return

        ' The highest set flag wins: Modify maps to Ändern, Write to Schreiben, and otherwise
        ' Lesen, because Read is always on.
        If Me.StatusModify = True Then
            Me.GroupUserGroup.UserStatus = UserStatus.Ändern
        ElseIf Me.StatusWrite = True Then
            Me.GroupUserGroup.UserStatus = UserStatus.Schreiben
        Else
            Me.GroupUserGroup.UserStatus = UserStatus.Lesen
        End If
    End Sub


End Class
End Namespace
