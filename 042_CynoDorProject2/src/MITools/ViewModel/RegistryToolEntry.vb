' Holds the values read from one registry tool subkey, with every string defaulting to empty and
' Autoload to False. Filename is worked out from Location instead of being stored directly.
Namespace MITools.ViewModel
Public Class RegistryToolEntry
    Public Sub New()
        _filename = String.Empty
        Autoload = False
        Description = String.Empty
        Location = String.Empty
        Owner = String.Empty
        Title = String.Empty
    End Sub
    Public Sub New(autoload As Boolean, description As String, location As String, owner As String, title As String)
        _filename = String.Empty
        Me.Autoload = autoload
        Me.Description = description
        Me.Location = location
        Me.Owner = owner
        Me.Title = title
    End Sub
    Public Property Autoload As Boolean
    Public Property Description As String
    Public Property Location As String
    Public Property Owner As String
    Public Property Title As String

    Private _filename As String
    ''' <summary>
    ''' Returns the last path segment of Location; for example "C:\Tools\mapcad.mbx" gives
    ''' "mapcad.mbx". When Location is empty or Nothing, the previously computed name is returned,
    ''' or an empty string if none was computed, so an old name survives Location being cleared.
    ''' </summary>
    Public ReadOnly Property Filename As String
        Get
            If Not String.IsNullOrEmpty(Me.Location) Then
                _filename = System.IO.Path.GetFileName(Me.Location)
            End If
            Return _filename
        End Get
    End Property

End Class
End Namespace
