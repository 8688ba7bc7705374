Imports CynoDor.MiV.Main.Support
Imports CynoDor.MiV.Shared.Extensions
Imports CynoDor.MiV.Shared
Imports CynoDor.MiV.Shared.Model
Imports System.ComponentModel
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.Commands
Imports System.Windows.Input
Imports CynoDor.MiV.Main.Support.Commands
Imports System.ServiceModel
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData

Namespace UserManagement.ViewModel
    ''' <summary>
    ''' View model for one password/user dialog whose behaviour is chosen by Mode; every setter
    ''' re-runs Validate, which writes a single status text that both reports the first problem
    ''' found and gates ChangeCommand.
    ''' </summary>
    Public Class NewPasswordWindowVM
        Inherits ViewModelBase
        Implements IDataErrorInfo

        ''' <summary>
        ''' Order matters: DialogMode must be set before LoginName, because the LoginName setter
        ''' branches on it; in ChangePassword and SetPassword modes that setter replaces UserItem
        ''' with the stored user looked up by name.
        ''' </summary>
        Sub New(user As User, mode As Mode)


            UserItem = user
            DialogMode = mode
            GroupsAssignable = {Mode.CreateUser}.Contains(mode)
            NameEditable = {Mode.CreateUser, Mode.EditUser}.Contains(mode)
            LoginName = UserItem.Name
            ' Until this line VerifyOldPassword still holds its field default True, so the
            ' Validate run by the LoginName setter above reports a missing current password; the
            ' later Validate calls overwrite that status.
            VerifyOldPassword = {Mode.ChangePassword}.Contains(mode)

            CurrentUserPassword = If(UserItem.IsNull, String.Empty, Helper.DecryptPassword(UserItem.Password))
            ' Modes without old-password entry get the stored password as OldPassword, which makes
            ' Validate treat the old-password step as satisfied when that password is non-empty.
            If Not VerifyOldPassword Then OldPassword = CurrentUserPassword

            Validate()

        End Sub

        Public Enum Mode
            ''' <summary>
            ''' Change own password
            ''' </summary>
            ChangePassword

            ''' <summary>
            ''' Setting user password by admin
            ''' </summary>
            SetPassword

            ''' <summary>
            ''' Create user
            ''' </summary>
            CreateUser

            ''' <summary>
            ''' Edit user fields except password
            ''' </summary>
            EditUser
        End Enum

        Public Property DialogMode As Mode

#Region "Validation"

        Public Property UserItem As User
        ''' <summary>
        ''' Is groups assignable for the created user
        ''' </summary>
        Public Property GroupsAssignable As Boolean

        ''' <summary>
        ''' Allows edit user name
        ''' </summary>
        Public Property NameEditable As Boolean

#End Region

#Region "View Model"

        Public Property VerifyOldPassword As Boolean
            Get
                Return _verifyOldPassword
            End Get
            Set(ByVal value As Boolean)
                _verifyOldPassword = value
                RaisePropertyChanged(Function() VerifyOldPassword)
            End Set
        End Property
        ''' <summary>
        ''' Default True is what the constructor sees before it assigns the mode-derived value.
        ''' </summary>
        Private _verifyOldPassword As Boolean = True

        Public Property LoginName As String
            Get
                Return _LoginName
            End Get
            Set(ByVal value As String)
                Try
                    ' Create and edit modes only check the typed name; other modes load the user
                    ' with that name, so later checks and saves act on that stored record.
                    If {Mode.CreateUser, Mode.EditUser}.Contains(DialogMode) Then
                        UserItem.ValidateName(value, True)
                    Else
                        Using ds = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                            UserItem = ds.GetUser(value)
                        End Using

                    End If

                    ' Reached only if the check or lookup did not throw; the stored name is
                    ' trimmed.
                    _LoginName = value.Trim
                    Validate()
                    RaisePropertyChanged(Function() LoginName)
                Catch ex As Exception
                    ' On failure the message is shown as Info status and the exception is
                    ' rethrown, so the previous name stays in place.
                    SetStatusText(ex.Message, StatusTextTypeEnum.Info)
                    Throw
                End Try
            End Set
        End Property
        Private _LoginName As String

        Private Property CurrentUserPassword As String

        Public Property OldPassword As String
            Get
                Return _oldPassword
            End Get
            Set(ByVal value As String)
                _oldPassword = value
                Validate()
                RaisePropertyChanged(Function() OldPassword)
            End Set
        End Property
        Private _oldPassword As String

        Public Property PasswordNew1 As String
            Get
                Return _passwordNew1
            End Get
            Set(ByVal value As String)
                Try
                    ' A password rejected by ValidatePassword is never stored; the field keeps its
                    ' prior value and the exception propagates after the message is shown.
                    UserItem.ValidatePassword(value)
                    _passwordNew1 = value.Trim
                    Validate()
                    RaisePropertyChanged(Function() PasswordNew1)
                Catch ex As Exception
                    SetStatusText(ex.Message, StatusTextTypeEnum.Info)
                    Throw
                End Try

            End Set
        End Property
        Private _passwordNew1 As String

        Public Property PasswordNew2 As String
            Get
                Return _passwordNew2
            End Get
            Set(ByVal value As String)
                Try
                    ' Same rule as PasswordNew1; both are trimmed before storage and compared in
                    ' Validate.
                    UserItem.ValidatePassword(value)
                    _passwordNew2 = value.Trim
                    Validate()
                    RaisePropertyChanged(Function() PasswordNew2)
                Catch ex As Exception
                    SetStatusText(ex.Message, StatusTextTypeEnum.Info)
                    Throw
                End Try

            End Set
        End Property
        Private _passwordNew2 As String

        Public ReadOnly Property ChangeCommand As ICommand
            Get
                ' Created once. It can run only when Validate has cleared StatusText to an empty
                ' string and the confirmation is filled in, e.g. New1 "abc" with New2 empty
                ' validates cleanly but stays disabled.
                If _changeCommand.IsNull Then _changeCommand = New ViewModelCommand(Of NewPasswordWindowVM)(Me, Function() String.IsNullOrEmpty(Me.StatusText) And Me.PasswordNew2.IsNotEmpty, _
                                                                                                                  Sub() ExecuteChangeCommand())
                Return _changeCommand
            End Get
        End Property
        Private _changeCommand As ICommand

        Public ReadOnly Property UserHasNoPasswort As Boolean
            Get
                ' True when the decrypted stored password is empty, including when the constructor
                ' saw no user.
                Return CurrentUserPassword.IsEmpty
            End Get
        End Property
#End Region
        Public ReadOnly Property UserGroups As List(Of UserGroup)
            Get
                If _userGroups.IsNull Then

                    Using ds = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                        ' Loaded once per instance; the group named "Jeder" is left out and the
                        ' rest are sorted by name.
                        _userGroups = ds.GetUserGroups().Where(Function(g) g.Name <> "Jeder").OrderBy(Function(g) g.Name).ToList()
                        ' A nameless group at index 0 acts as the "no group" choice, since
                        ' ExecuteChangeCommand skips groups with an empty name.
                        _userGroups.Insert(0, ds.CreateUserGroup("", False))
                    End Using

                End If
                Return _userGroups
            End Get

        End Property
        Private _userGroups As List(Of UserGroup)
#Region "IDataErrorInfo Members"

        Public ReadOnly Property [Error] As String Implements IDataErrorInfo.[Error]
            Get
                ' Errors are never reported per field here; they surface only through StatusText.
                Return String.Empty
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
            Get
                Select Case columnName
                    Case "LoginName", "PasswordOld", "PasswordNew1", "PasswordNew2"
                        ' Re-runs the status check for these column names and always returns
                        ' Nothing, so no field is marked invalid by this indexer.
                        Validate()
                End Select
                Return Nothing
            End Get
        End Property

#End Region

        Public ReadOnly Property WindowTitle
            Get
                Select Case DialogMode
                    Case Mode.CreateUser
                        Return "Benutzer hinzufügen"
                    Case Mode.SetPassword
                        Return "Passwort setzen"
                    Case Mode.EditUser
                        Return "Benutzer bearbeiten"
                    ' ChangePassword falls through to this title.
                    Case Else
                        Return "Passwort Ändern"
                End Select

            End Get
        End Property

        Public ReadOnly Property PasswordLabel As String
            Get
                Select Case DialogMode
                    Case Mode.ChangePassword
                        Return "neues Passwort"
                End Select
                Return "Passwort"
            End Get
        End Property

        Public Property AssignedUserGroup As UserGroup

        Private Sub ExecuteChangeCommand()

            Select DialogMode
                ' Puts PasswordNew1 on UserItem as entered, with no encryption, and adds a group
                ' link only for a group with a name; this branch makes no data store call.
                Case Mode.CreateUser
                    UserItem.Password = PasswordNew1
                    UserItem.Name = LoginName

                    If AssignedUserGroup.IsNotNull AndAlso AssignedUserGroup.Name.IsNotEmpty Then
                        Dim newUserUserGroup = UserUserGroup.CreateUserUserGroup(Guid.NewGuid())
                        newUserUserGroup.User = UserItem
                        newUserUserGroup.UserGroup = AssignedUserGroup
                        UserItem.UserUserGroup.Add(newUserUserGroup)
                    End If

                Case Else
                    ' Applies to SetPassword, ChangePassword and EditUser alike, so EditUser also
                    ' writes a password.
                    If UserItem.IsNotNull Then
                        UserItem.Name = LoginName
                        UserItem.Password = Helper.EncryptPasswordCaseInsensitive(PasswordNew1)

                        Using ds = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL


                            ' A fresh copy is loaded by ID and only its Password is copied and
                            ' saved; the name assigned to UserItem above is not written to this
                            ' copy.
                            Dim dbUserItem = ds.GetUser(UserItem.UserID)
                            dbUserItem.Password = UserItem.Password

                            ds.SaveChanges()
                        End Using

                    End If


            End Select

        End Sub

        ''' <summary>
        ''' Checks run in a fixed order and the first failure sets an Error status and returns, so
        ''' only one message is shown at a time; passing all of them clears the status to empty,
        ''' which ChangeCommand requires.
        ''' </summary>
        Private Sub Validate()

            If LoginName.IsEmpty Then
                SetStatusText("Bitte geben Sie einen gültigen Login ein.", StatusTextTypeEnum.Error)
                Return
            End If

            If String.IsNullOrEmpty(OldPassword) And VerifyOldPassword Then
                SetStatusText("Bitte geben Sie Ihr aktuelles Passwort ein.", StatusTextTypeEnum.Error)
                Return
            End If

            Dim passwordOK As Boolean = True

            If Not LoginName.IsEmpty AndAlso (VerifyOldPassword OrElse Not OldPassword.IsEmpty) Then
                If VerifyOldPassword Then
                    ' ChangePassword: the entered old password is encrypted case-insensitively and
                    ' must equal the stored value, otherwise the login message below is shown.
                    passwordOK = UserItem.Password = Helper.EncryptPasswordCaseInsensitive(OldPassword)
                Else
                    ' Other modes only require that a user object exists once a non-empty old
                    ' password was prefilled.
                    passwordOK = UserItem.IsNotNull
                End If


            End If

            If Not passwordOK Then
                SetStatusText("Bitte geben Sie einen gültigen Login ein.", StatusTextTypeEnum.Error)
                Return
            End If


            If String.IsNullOrEmpty(PasswordNew1) Then
                If {Mode.CreateUser}.Contains(DialogMode) Then
                    ' In CreateUser an empty password is not an error, but the two-space status is
                    ' still non-empty, so ChangeCommand stays disabled without showing a message.
                    SetStatusText("  ", StatusTextTypeEnum.Info)
                Else
                    SetStatusText("Bitte vergeben Sie ein Passwort.", StatusTextTypeEnum.Error)
                End If

                Return
            End If


            ' A mismatch is reported only once the confirmation has text, so typing the first
            ' password alone does not raise it.
            If PasswordNew1 <> PasswordNew2 And PasswordNew2.IsNotEmpty Then
                SetStatusText("Passwörter sind nicht identisch.", StatusTextTypeEnum.Error)
                Return
            End If


            SetStatusText("", StatusTextTypeEnum.Info)

        End Sub

    End Class

End Namespace
