' Holds a list of Relation entries and can be created empty or from existing entries.
Namespace CynoDor.Exporter.Model
Public Class RelationCollection
    Inherits List(Of Relation)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(list As IEnumerable(Of Relation))
        MyBase.New(list)
    End Sub
End Class
End Namespace
