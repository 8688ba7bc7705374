' Holds link type names as strings, added via Add(LinkType); HasGraphicTypes is True for any count
' other than exactly two, including an empty list.
Imports CynoDor.Project.Management.Shared.Types.Search

Namespace Manager.BL
Public Class RelationTypeFilterCollection
    Inherits List(Of String)

    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property HasGraphicTypes As Boolean
        Get
            Return Not Me.Count = 2
        End Get
    End Property

    Public Overloads Sub Add(ByVal type As LinkType)
        MyBase.Add(type.ToString)
    End Sub

End Class
End Namespace
