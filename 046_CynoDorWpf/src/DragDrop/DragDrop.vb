Imports System.Collections

Namespace DragDrop
''' <summary>
''' A view model that accepts items dragged onto its lists.
''' </summary>
Public Interface IDropTarget
    Sub DragOver(dropInfo As IDropInfo)
    Sub Drop(dropInfo As IDropInfo)
End Interface

''' <summary>
''' Where a drag started and what it carries.
''' </summary>
Public Interface IDragInfo
    ReadOnly Property SourceCollection As IEnumerable
End Interface

''' <summary>
''' A drop in progress: the dragged data, the drag it belongs to, the list under the mouse and the
''' effect the target allows.
''' </summary>
Public Interface IDropInfo
    ReadOnly Property Data As Object
    ReadOnly Property DragInfo As IDragInfo
    ReadOnly Property TargetCollection As IEnumerable
    Property Effects As DragDropEffects
End Interface

Public NotInheritable Class DragDrop
    ''' <summary>
    ''' Handler used where a target only wants the default behaviour: move between lists.
    ''' </summary>
    Public Shared ReadOnly Property DefaultDropHandler As IDropTarget = New DefaultDropHandler()
End Class

''' <summary>
''' Allows a move when the target list can take the data, and moves it on drop.
''' </summary>
Public Class DefaultDropHandler
    Implements IDropTarget

    Public Overridable Sub DragOver(dropInfo As IDropInfo) Implements IDropTarget.DragOver
        Dim target As IList = TryCast(dropInfo.TargetCollection, IList)
        dropInfo.Effects = If(dropInfo.Data IsNot Nothing AndAlso target IsNot Nothing AndAlso Not target.IsReadOnly, DragDropEffects.Move, DragDropEffects.None)
    End Sub

    Public Overridable Sub Drop(dropInfo As IDropInfo) Implements IDropTarget.Drop
        Dim source As IList = TryCast(dropInfo.DragInfo.SourceCollection, IList)
        Dim target As IList = TryCast(dropInfo.TargetCollection, IList)
        If target Is Nothing OrElse dropInfo.Data Is Nothing Then Return
        If source IsNot Nothing Then source.Remove(dropInfo.Data)
        target.Add(dropInfo.Data)
    End Sub
End Class
End Namespace
