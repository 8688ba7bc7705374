' Tree node for a macro's rights within a user group, wrapping a MacroUserGroup row. Assigning
' MacroUserGroup fills in Macro and UserGroup when they are missing and subscribes to the row, so
' a UserStatus change triggers a save. The Read, Write and Modify flags cascade as in the group
' rights node: Modify implies Write, Write implies Read, and clearing a level clears those above
' it. However, RefreshGroupUserStatus and SetUserStatus only check for a missing row, so the flags
' are neither loaded from MacroUserGroup nor written to it. Children are the users of the user
' group.
Imports CynoDor.Data.Enumerations
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
Public Class MacroUserGroupRightsTreeViewItem : Inherits MacroTreeViewItem
    Public Sub New()
        MyBase.New()
    End Sub

    Private _groupUserGroup As MacroUserGroup

    Public Property MacroUserGroup As MacroUserGroup
        Get
            Return _groupUserGroup
        End Get
        Set(value As MacroUserGroup)
            Me._groupUserGroup = value

            ' Macro and UserGroup are only taken from the row when they are not set already.
            ' Setting Macro also makes the base class's WithEvents handler listen to that macro,
            ' so its changes are saved.
            If Me.Macro Is Nothing Then
                value.MacroReference.LazyLoad()
                Me.Macro = value.Macro
            End If

            If Me.UserGroup Is Nothing Then
                value.UserGroupReference.LazyLoad()
                Me.UserGroup = value.UserGroup
            End If

            ' The refresh runs before the handler is attached, and a handler is added again on
            ' every assignment.
            RefreshGroupUserStatus()
            AddHandler value.PropertyChanged, AddressOf GroupUserGroupPropertyChanged
            Me.RaisePropertyChanged("MacroUserGroup")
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
    ''' Read is always reported as True. Setting False clears Write and, through Write, Modify.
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
            ' Stored before cascading so the nested setters see it. True also sets Write and Read.
            Me._statusModify = value
            If value = True Then
                Me.StatusWrite = True
            End If
            Me.SetUserStatus()
            Me.RaisePropertyChanged("StatusModify")
        End Set
    End Property

    ''' <summary>
    ''' Italic while disabled, normal when enabled. Other properties are ignored.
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
                    ' Reacts only to UserStatus. It opens a new store and calls SaveChanges on it,
                    ' and errors are shown rather than thrown.
                    Using DB As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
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
    ''' Requires UserGroup. Adds one UserTreeViewItem child for each user of that group.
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
        If Me.MacroUserGroup Is Nothing Then Return
    End Sub

    Private Sub SetUserStatus()
        If Me.MacroUserGroup Is Nothing Then Return
    End Sub

End Class
End Namespace
