' Another subclass of GroupUserGroupRightsTreeViewItem that adds only a parameterless constructor.
Namespace ViewModel
Public Class GroupUserGroupTreeViewItems
    Inherits GroupUserGroupRightsTreeViewItem

#Region "Konstruktor"
    Sub New()
    End Sub
#End Region
End Class
End Namespace
