' Tree item that holds a UserInterface entity. Its SaveChanges handler is empty, so saving leaves
' the interface untouched.
Imports CynoDor.Project.ManagementData

Namespace ViewModel
Public Class InterfaceTreeViewItem : Inherits CynoDor.SharedUI.ViewModel.TreeViewItemViewModel

    Public Sub New()
        MyBase.New(Nothing, False)
    End Sub

    Public Property UserInterface As UserInterface

#Region " ISaveChanges "

    Private Sub UpdateInterface() Handles Me.SaveChanges
    End Sub

#End Region


End Class

End Namespace
