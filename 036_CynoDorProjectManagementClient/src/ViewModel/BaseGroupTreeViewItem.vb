' Abstract tree node for group items. It adds a checked state whose storage is supplied by
' subclasses, and a cached dotted hierarchy key built from the Order values of its
' GroupFolderTreeViewItem ancestors. It can also check for an ancestor and load its children on
' demand. Setting IsChecked hands off to the subclass and then raises CheckedChanged.
Imports System.Windows
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
Public MustInherit Class BaseGroupTreeViewItem
    Inherits BaseTreeViewItem
    Public Sub New()
        ' Makes a root node with no parent and lazy loading turned on.
        MyBase.New(Nothing, True)
    End Sub

    Public Sub New(parent As TreeViewItemViewModel, lazyLoad As Boolean)
        MyBase.New(parent, lazyLoad)
    End Sub

    Protected MustOverride Sub SetIsChecked(value As Boolean?)
    Protected MustOverride Function GetIsChecked() As Boolean?

    Protected Friend MustOverride Sub SetIsChecked(value As Boolean?, updateChildren As Boolean, updateParent As Boolean)

    Public Event CheckedChanged(sender As BaseGroupTreeViewItem)

#Region "Properties"
    Public Property User As User
    Public Property ImgeSourceVisibility As Visibility
    Public Property UserGroup As UserGroup
    Public Overridable Property Level As Integer
    Private _NodeHierarchy As String
    Public ReadOnly Property NodeHierarchy() As String
        Get
            ' The key is built only while the stored value is empty, then reused on later reads.
            ' Example: Order 3 under a folder whose key is "01" gives "01.03"; with no folder
            ' parent it gives "03".
            If (StringExtensions.IsEmpty(_NodeHierarchy)) Then
                Dim groupTreeviewItem = TryCast(Parent, GroupFolderTreeViewItem)
                If ObjectExtensions.IsNull(groupTreeviewItem) Then
                    _NodeHierarchy = Order.ToString("00")
                Else
                    _NodeHierarchy = String.Format("{0}.{1}", groupTreeviewItem.NodeHierarchy, Order.ToString("00"))
                End If
            End If
            Return _NodeHierarchy
        End Get
    End Property
    Public Property IsChecked As Boolean?
        Get
            Return GetIsChecked()
        End Get
        Set(value As Boolean?)
            SetIsChecked(value)
            ' Raised after every set, even when the value is unchanged.
            RaiseEvent CheckedChanged(Me)
        End Set
    End Property

    Public Property LoadHiddenTables As Boolean
#End Region

#Region "Methods"
    Public Function IsDescendentOf(item As BaseGroupTreeViewItem) As Boolean
        Dim parentGroup As BaseGroupTreeViewItem = TryCast(Parent, BaseGroupTreeViewItem)
        ' Climbs only through BaseGroupTreeViewItem parents, so the search stops at the first
        ' ancestor of another type. The node itself is never matched.
        While (parentGroup IsNot Nothing)
            If (parentGroup.Equals(item)) Then
                Return True
            End If
            parentGroup = TryCast(parentGroup.Parent, BaseGroupTreeViewItem)
        End While
        Return False
    End Function

    Public Sub LoadChildrenIfNotLoaded()
        ' The dummy placeholder is cleared before LoadChildren so it doesn't stay among the real
        ' children.
        If (HasDummyChild) Then
            Children.Clear()
            LoadChildren()
        End If
    End Sub
#End Region

End Class
End Namespace
