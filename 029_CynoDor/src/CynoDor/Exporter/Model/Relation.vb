' Describes one relation to export by name, with a display alias, a group and a selection flag;
' the name is the key that RelationCollection uses.
Namespace CynoDor.Exporter.Model
    Public Class Relation
        Private _Name As String
        Private _Alias As String

        Public Sub New()
            Name = String.Empty
            Group = String.Empty
        End Sub

        Public Sub New(name As String, [alias] As String)
            Me.Name = String.Empty
            Group = String.Empty
            Me.Name = name
            Me.Alias = [alias]
        End Sub

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Public Property [Alias] As String
            Get
                ' An empty alias falls back to the name and is stored. For example, Name "Roads"
                ' gives Alias "Roads", which then stays even if Name changes later.
                If String.IsNullOrEmpty(_Alias) Then
                    _Alias = Name
                End If
                Return _Alias
            End Get
            Set(value As String)
                _Alias = value
            End Set
        End Property

        Public Property Group As String

        Public Property Selected As Boolean
    End Class
End Namespace
