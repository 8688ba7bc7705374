' Same node as GroupUserGroupRightsTreeViewItem, adding no members of its own.
Namespace ViewModel
Public Class GroupUserGroupTreeViewItem : Inherits GroupUserGroupRightsTreeViewItem
End Class

End Namespace
