' Wraps a user and a group as an editable settings row, where each text property takes its default
' from the user or group on first read and keeps any value assigned later.
Imports CynoDor.Project.ManagementData

Namespace GroupManagement.ViewModel

    Public Class UserSetting

        Public Sub New()
        End Sub

        Public Sub New(valUser As User, valGroup As Group)
            User = valUser
            Group = valGroup
        End Sub

        Public Property User As User

        Public Property Group As Group


        Private _userName As String

        Public Property UserName() As String
            Get
                ' In Visual Basic, a string compared with "= Nothing" also matches "", so an empty
                ' value is reloaded from the user on the next read.
                If _userName = Nothing Then _userName = User.Name
                Return _userName
            End Get
            Set(ByVal value As String)
                _userName = value
            End Set
        End Property

        Private _name As String

        Public Property Name() As String
            Get
                If _name = Nothing Then _name = Group.Name
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Private _applicationFileName As String

        Public Property ApplicationFileName() As String
            Get
                If _applicationFileName = Nothing Then _applicationFileName = Group.ApplicationFileName
                Return _applicationFileName
            End Get
            Set(ByVal value As String)
                _applicationFileName = value
            End Set
        End Property

        Private _configFileName As String

        Public Property ConfigFileName() As String
            Get
                ' Builds the path from User.Name, not the UserName property, so an edited UserName
                ' doesn't change it; for example, user "u1" and config "app.config" give
                ' "u1\app.config".
                If _configFileName = Nothing Then _configFileName = User.Name & "\" & Group.ConfigFileName
                Return _configFileName
            End Get
            Set(ByVal value As String)
                _configFileName = value
            End Set
        End Property

    End Class

End Namespace
