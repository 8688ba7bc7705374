' Group tree view item that adds only a parameterless constructor to its base.
Imports CynoDor.Project.Management.Shared

Namespace ViewModel
Public Class GroupCollectionUserTreeViewItem
    Inherits GroupTreeViewItem

    Public Sub New()
    End Sub

End Class
End Namespace
