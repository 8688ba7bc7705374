' Tree node for one coordinate-system category. It has no parent and passes True to the base
' constructor. Its LoadChildren override adds one member node per member, sorted by name, with
' this node as the parent.
Imports CynoDor.SharedUI.ViewModel
Namespace MITools.ViewModel
Public Class CoordSysCategoryViewModel
    Inherits TreeViewItemViewModel

    Public Sub New(cat As ProjectionParser.CoordSysCategory)
        MyBase.New(Nothing, True)
        Name = cat.Name
        Category = cat
    End Sub

    Public Property Name As String
    Private Category As ProjectionParser.CoordSysCategory

    Protected Overrides Sub LoadChildren()
        For Each member As CoordSysMemberViewModel In From p In Category.CoordSysMembers Order By p.Name Select New CoordSysMemberViewModel(p, Me)
            Children.Add(member)
        Next
    End Sub
End Class
End Namespace
