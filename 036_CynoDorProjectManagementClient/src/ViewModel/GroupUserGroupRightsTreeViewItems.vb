' Subclass of GroupUserGroupRightsTreeViewItem that adds only a parameterless constructor.
Namespace ViewModel
Public Class GroupUserGroupRightsTreeViewItems
    Inherits GroupUserGroupRightsTreeViewItem

#Region "Konstruktor"
    Sub New()
    End Sub
#End Region
End Class
End Namespace
