' Holds the IDs of recently added groups; assigning a list stores only the IDs that were absent
' from the list held before, and a missing list reads back as empty.
Imports CynoDor.Shared

Namespace CynoDorWrapper
Public Class GroupHandler
    Private _RecentlyAddedGroupIds As List(Of Guid)

    Public Property RecentlyAddedGroupIds As List(Of Guid)
        Get
            If _RecentlyAddedGroupIds Is Nothing Then _RecentlyAddedGroupIds = New List(Of Guid)
            Return _RecentlyAddedGroupIds
        End Get
        Set
            If Value Is Nothing Then Value = New List(Of Guid)
            Dim newIDs As New List(Of Guid)
            If _RecentlyAddedGroupIds.IsNotNull Then
                ' Example: held {A, B}, assigned {B, C}, stored {C}.
                newIDs.AddRange(Value.Where(Function(id) Not _RecentlyAddedGroupIds.Contains(id)))
            Else
                newIDs = Value
            End If

            _RecentlyAddedGroupIds = newIDs
        End Set
    End Property

End Class
End Namespace
