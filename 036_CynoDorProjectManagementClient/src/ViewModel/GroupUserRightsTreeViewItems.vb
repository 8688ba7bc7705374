Namespace ViewModel
''' <summary>
''' Adds nothing to GroupUserRightsTreeViewItem; all behaviour comes from the base class.
''' </summary>
Public Class GroupUserRightsTreeViewItems
    Inherits GroupUserRightsTreeViewItem

#Region "Konstruktor"
    Sub New()
    End Sub
#End Region
End Class
End Namespace
