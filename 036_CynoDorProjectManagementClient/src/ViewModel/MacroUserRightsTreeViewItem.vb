' Tree node for a single user's rights on a macro, wrapping a MacroUser row. Assigning MacroUser
' fills in Macro and User when they are missing and subscribes to the row, so any property change
' on it triggers SaveChanges on a newly opened store. The Read, Write and Modify flags cascade
' like those of the other rights nodes. SetUserStatus and RefreshGroupUserStatus have no body, so
' the flags do not reach MacroUser.
Imports CynoDor.Data.Enumerations
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
Public Class MacroUserRightsTreeViewItem : Inherits MacroTreeViewItem

    Private _groupUser As MacroUser

    Public Property MacroUser As MacroUser
        Get
            Return Me._groupUser
        End Get
        Set(value As MacroUser)
            Me._groupUser = value

            ' Macro and User come from the row only when they are not already set. The handler is
            ' attached before the refresh, and again on every assignment.
            If Me.Macro Is Nothing Then
                value.MacroReference.LazyLoad()
                Me.Macro = value.Macro
            End If

            If Me.User Is Nothing Then
                value.UserReference.LazyLoad()
                Me.User = value.User
            End If

            AddHandler value.PropertyChanged, AddressOf GroupUser_PropertyChanged
            RefreshGroupUserStatus()
            Me.RaisePropertyChanged("MacroUser")
        End Set
    End Property

    Private _statusWrite As Boolean
    Private _statusModify As Boolean

    ''' <summary>
    ''' Always True. Setting False clears Write and, through Write, Modify.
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
            Me._statusModify = value
            If value = True Then
                Me.StatusWrite = True
            End If
            Me.SetUserStatus()
            Me.RaisePropertyChanged("StatusModify")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the user-group variant, this saves on every property name, not only UserStatus.
    ''' Errors are shown through Fehler.Message.Show.
    ''' </summary>
    Private Sub GroupUser_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            Using db As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                db.SaveChanges()
            End Using
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub GroupUserRightsTreeViewItem_SaveChanges() Handles Me.SaveChanges
        Try

        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub RefreshGroupUserStatus()

    End Sub

    Private Sub SetUserStatus()

    End Sub
End Class
End Namespace
