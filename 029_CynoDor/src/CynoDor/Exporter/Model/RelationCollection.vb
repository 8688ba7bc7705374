' Keys relations by Name, so adding two relations with the same name throws.
Imports System.Collections.ObjectModel

Namespace CynoDor.Exporter.Model
    Public Class RelationCollection
        Inherits KeyedCollection(Of String, Relation)

        Protected Overloads Overrides Function GetKeyForItem(item As Relation) As String
            Return item.Name
        End Function
    End Class
End Namespace
