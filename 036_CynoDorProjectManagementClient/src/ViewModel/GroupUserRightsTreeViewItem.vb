' Tree item that shows one user's rights in a group as three linked flags: read, write and modify.
' Assigning GroupUser fills in Group and User if they are missing, subscribes to the entity's
' changes and copies its UserStatus into the flags. Each flag setter writes the strongest set flag
' back as UserStatus. UserStatus changes the entity reports are saved through a new data store
' context.
Imports CynoDor.Project.ManagementData

Namespace ViewModel
Partial Public Class GroupUserRightsTreeViewItem
    Inherits GroupTreeViewItem

#Region "Felder"
    Private _groupUser As ManagementData.GroupUser
    Private _statusWrite As Boolean
    Private _statusModify As Boolean
#End Region

#Region "Konstruktor"
    Public Sub New()
    End Sub
#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' Gruppenzuordnung zum Benutzer
    ''' </summary>
    Public Property GroupUser As ManagementData.GroupUser
        Get
            Return _groupUser
        End Get
        Set(ByVal value As ManagementData.GroupUser)
            _groupUser = value
            ' value must not be Nothing. A Group or User already set on the item is kept, and only
            ' a missing one is lazy loaded from the entity.
            If Group Is Nothing Then
                value.GroupReference.LazyLoad()
                Group = value.Group
            End If
            If User Is Nothing Then
                value.UserReference.LazyLoad()
                User = value.User
            End If

            ' The handler is attached before the refresh, so UserStatus writes made during the
            ' refresh also reach it if the entity reports them. _groupUser is already set, so
            ' those writes go to this entity.
            AddHandler value.PropertyChanged, AddressOf GroupUser_PropertyChanged
            RefreshGroupUserStatus()
            RaisePropertyChanged("GroupUser")
        End Set
    End Property
    ''' <summary>
    ''' Lesen
    ''' </summary>
    Public Property StatusRead As Boolean
        Get
            ' Read is always granted; the setter only clears write when it is given False.
            Return True
        End Get
        Set(ByVal value As Boolean)
            If Not value Then
                StatusWrite = False
            End If
            SetUserStatus()
            RaisePropertyChanged("StatusRead")
        End Set
    End Property
    ''' <summary>
    ''' Schreiben
    ''' </summary>
    Public Property StatusWrite As Boolean
        Get
            Return _statusWrite
        End Get
        Set(value As Boolean)
            _statusWrite = value
            If value Then
                ' Rights build on each other: write implies read, and clearing write clears
                ' modify. For example, StatusWrite = False clears modify, and then SetUserStatus
                ' stores Read.
                StatusRead = True
            Else
                StatusModify = False 'weil liest und schreibt immer
            End If
            SetUserStatus()
            RaisePropertyChanged("StatusWrite")
        End Set
    End Property
    ''' <summary>
    ''' Bearbeiten
    ''' </summary>
    Public Property StatusModify As Boolean
        Get
            Return _statusModify
        End Get
        Set(ByVal value As Boolean)
            _statusModify = value
            If value Then
                ' Setting modify chains down through StatusWrite to StatusRead, and each setter
                ' calls SetUserStatus, so UserStatus ends up as Modify.
                StatusWrite = True
            End If
            SetUserStatus()
            RaisePropertyChanged("StatusModify")
        End Set
    End Property
#End Region

#Region "Methoden"
    ''' <summary>
    ''' Die Gruppen-Rechte des Benutzers abspeichern
    ''' </summary>
    Private Sub GroupUser_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            Using context As ManagementData.CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
                ' First throws if no row has this GroupUserID; that exception is caught below and
                ' shown, as are save failures.
                Dim gu = (From gr In context.GroupUser
                          Where gr.GroupUserID = GroupUser.GroupUserID
                          Select gr).First()
                Select Case e.PropertyName
                    Case "UserStatus"
                        gu.UserStatus = GroupUser.UserStatus
                End Select
                ' Saving happens for any property name, but only UserStatus is copied onto the
                ' stored row.
                context.SaveChanges()
            End Using
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub GroupUserRightsTreeViewItem_SaveChanges() Handles MyBase.SaveChanges
        Try
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub RefreshGroupUserStatus()
        If GroupUser IsNot Nothing Then
            ' Setting the matching flag also sets the weaker ones through the setters. Flags that
            ' are already True stay set.
            Select Case GroupUser.UserStatus
                Case GroupUserState.Read
                    StatusRead = True
                Case GroupUserState.Write
                    StatusWrite = True
                Case GroupUserState.Modify
                    StatusModify = True
            End Select
        End If
    End Sub

    Private Sub SetUserStatus()
        If GroupUser IsNot Nothing Then
            ' The highest set flag wins, and Read is the fallback.
            If StatusModify Then
                GroupUser.UserStatus = GroupUserState.Modify
            ElseIf StatusWrite Then
                GroupUser.UserStatus = GroupUserState.Write
            Else
                GroupUser.UserStatus = GroupUserState.Read
            End If
        End If
    End Sub
#End Region
End Class
End Namespace
