' View model for the login control. It holds the entered name and password, and its login command
' checks them against the store and admits only administrators. On success the user is stored in
' ApplicationInfo and MyVisibility is set to Collapsed. Failures only set a status text.
Imports System.Windows.Input
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports System.Windows
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
Public Class LoginControlVM : Inherits ViewModelBase

    Public Sub New(ByVal ownerControl As System.Windows.Controls.UserControl)
        Me.MyControl = ownerControl
    End Sub

    Private _myControl As System.Windows.Controls.UserControl
    Public Property MyControl As System.Windows.Controls.UserControl
        Get
            Return Me._myControl
        End Get
        Set(value As System.Windows.Controls.UserControl)
            Me._myControl = value
        End Set
    End Property

#Region "Properties"
    Public Property Password As String
    Public Property LoginName As String
#End Region

#Region "Commands"

    Private _loginCommand As ICommand
    Public ReadOnly Property LoginCommand As ICommand
        Get
            ' Created on first read and then reused. It can always execute, so empty input is
            ' handled inside ExecuteLoginCommand.
            If _loginCommand.IsNull Then
                _loginCommand = New ViewModelCommand(Of LoginControlVM)(Me, Function() True, AddressOf ExecuteLoginCommand)
            End If
            Return _loginCommand
        End Get
    End Property

    Private Sub ExecuteLoginCommand()
        Try
            ' Name and password must both be non-empty; otherwise nothing is looked up and an
            ' error status is shown. A missing user and a non-admin user get different messages,
            ' and only an admin is stored as the current user.
            If Not String.IsNullOrEmpty(LoginName) AndAlso Not String.IsNullOrEmpty(Password) Then
                Me.MyControl.Cursor = Cursors.Wait
                Using DB As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    Dim user As User = DB.GetUser(Me.LoginName, Me.Password)
                    If user Is Nothing Then
                        Me.SetStatusText("Anmeldung nicht erfolgreich.", StatusTextTypeEnum.Error)
                    Else
                        If user.Admin = False Then
                            Me.SetStatusText("Keine Administrationsrechte vorhanden.", StatusTextTypeEnum.Error)
                        Else
                            ApplicationInfo.GetInfo().User = user
                            Me.MyVisibility = Visibility.Collapsed
                        End If
                    End If
                End Using
            Else
                Me.SetStatusText("Anmeldung nicht möglich.", StatusTextTypeEnum.Error)
            End If
        Finally
            If Me.MyControl IsNot Nothing Then
                Me.MyControl.Cursor = Cursors.Arrow
            End If
        End Try
    End Sub

#End Region

    Private _visibility As Visibility

    Public Property MyVisibility As Visibility
        Get
            Return Me._visibility
        End Get

        Set(value As Visibility)
            Me._visibility = value
            Me.RaisePropertyChanged("MyVisibility")
        End Set
    End Property

End Class
End Namespace
