Imports System.ComponentModel
Imports My.Resources

Namespace CynoDor.Exporter.View
Public Class LoginForm

#Region "Constructor"

    Private _MyResource As ComponentResourceManager

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        ' Bearbeiten des Benutzernamens disablen
        cntUser.Enabled = False

        ' TextChanged Event zuweisen
        AddHandler cntPassword.TextChanged, AddressOf Password_TextChanged
    End Sub

    Public ReadOnly Property MyResource As ComponentResourceManager
        Get
            If _MyResource Is Nothing Then
                _MyResource = New ComponentResourceManager(GetType(LoginForm))
            End If
            Return _MyResource
        End Get
    End Property

#End Region

#Region "Properties"

    Public WriteOnly Property DbName As String
        Set(value As String)
            ' The resource text must hold a {0} placeholder for the name; any other braces in it
            ' must be doubled or String.Format throws.
            cntDb.Text = String.Format(ExporterResource.DbLoginInfo, value)
        End Set
    End Property

    Public WriteOnly Property Username As String
        Set(value As String)
            cntUser.Text = value
        End Set
    End Property

    Public ReadOnly Property Password As String
        Get
            Return cntPassword.Text
        End Get
    End Property


#End Region

#Region "Methods"

    ''' <summary>
    ''' Aktiviert den OK-Button, sobald das Passwort nicht leer ist.
    ''' </summary>
    Private Sub Password_TextChanged(sender As Object, e As EventArgs)
        ' OK stays usable only while the password box holds at least one character; whitespace
        ' alone still counts as a password.
        cntOk.Enabled = Not String.IsNullOrEmpty(cntPassword.Text)
    End Sub

#End Region


End Class
End Namespace
