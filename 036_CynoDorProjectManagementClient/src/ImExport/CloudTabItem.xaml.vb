' Tab page that hosts a FileExplorer and acts as the outside face for it. Whenever the CloudPath
' dependency property changes, its value is pushed into the explorer. The explorer's drag-over and
' drop notifications are raised again unchanged as this tab's own events, so owners subscribe here
' instead of reaching into the tree.
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel

Namespace ImExport
Partial Public Class CloudTabItem
    Inherits TabItem
    Public Delegate Sub DoDragOverEventHandler(ByVal dropInfo As IDropInfo)
    Public Event DoDragOver As DoDragOverEventHandler

    Public Delegate Sub DoDropEventHandler(ByVal dropInfo As IDropInfo)
    Public Event DoDrop As DoDropEventHandler

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        ' The handlers are attached in the constructor, after InitializeComponent has created
        ' cntFileTree. Without them, the DoDragOver and DoDrop events of this tab would never be
        ' raised.
        AddHandler cntFileTree.DoDragOver, New FileExplorer.DoDragOverEventHandler(AddressOf LocalTree_DoDragOver)
        AddHandler cntFileTree.DoDrop, New FileExplorer.DoDropEventHandler(AddressOf LocalTree_DoDrop)
    End Sub
    Public ReadOnly Property Explorer As FileExplorer
        Get
            Return cntFileTree
        End Get
    End Property
    Public Shared ReadOnly CloudPathProperty As DependencyProperty = DependencyProperty.Register("CloudPath", GetType(CloudPathVI), GetType(CloudTabItem), New PropertyMetadata(Nothing, AddressOf CloudPathPropertyChanged))
    Public Property CloudPath As CloudPathVI
        Get
            Return GetValue(CloudPathProperty)
        End Get
        Set(ByVal value As CloudPathVI)
            SetValue(CloudPathProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' WPF calls this shared callback on every CloudPath change, with the sender being the
    ''' CloudTabItem whose value changed, so the work is routed to that instance.
    ''' </summary>
    Private Shared Sub CloudPathPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim item = DirectCast(sender, CloudTabItem)
        item.CloudPath_Changed(sender, e)
    End Sub

    Private Sub CloudPath_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' The current value is passed on as is, so setting CloudPath to Nothing also sets the
        ' explorer's path to Nothing.
        Me.cntFileTree.CloudPath = CloudPath
    End Sub

    Private Sub LocalTree_DoDragOver(dropinfo As IDropInfo)
        RaiseEvent DoDragOver(dropinfo)
    End Sub
    Private Sub LocalTree_DoDrop(dropinfo As IDropInfo)
        RaiseEvent DoDrop(dropinfo)
    End Sub
End Class
End Namespace
