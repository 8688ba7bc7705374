' Tree leaf for one coordinate system. It passes False to the base and copies Name and EPSG. Only
' the two-argument constructor sets a parent and fills Category from the parent's name; otherwise
' Category stays Nothing.
Imports CynoDor.SharedUI.ViewModel

Namespace MITools.ViewModel
Public Class CoordSysMemberViewModel
    Inherits TreeViewItemViewModel

    Public Sub New(member As ProjectionParser.CoordSysMember)
        MyBase.New(Nothing, False)
        Name = member.Name
        EPSG = member.EPSG
    End Sub

    Public Sub New(member As ProjectionParser.CoordSysMember, parentCategory As CoordSysCategoryViewModel)
        MyBase.New(parentCategory, False)
        Name = member.Name
        EPSG = member.EPSG
        Category = parentCategory.Name
    End Sub

    Public Property Category As String

    Public Property Name As String
    Public Property EPSG As Integer
End Class
End Namespace
