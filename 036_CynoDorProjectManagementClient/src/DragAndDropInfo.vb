' A read-only pair, set once in the constructor, that holds an IDropInfo together with a flag
' saying whether the target item lies below the insert cursor.
Option Explicit On
Option Strict On

Imports CynoDor.SharedUI.DragDrop

Public Class DragAndDropInfo

    Public ReadOnly Property DropInfo As IDropInfo
        Get
            Return _DropInfo
        End Get
    End Property

    Public ReadOnly Property TargetItemIsBelowInsertCursor As Boolean
        Get
            Return _TargetitemIsBelowInsertCursor
        End Get
    End Property

    Private _DropInfo As IDropInfo
    Private _TargetitemIsBelowInsertCursor As Boolean

    ''' <summary>
    ''' Both values are stored as given, without checks, so a Nothing drop info is passed on
    ''' unchanged.
    ''' </summary>
    Public Sub New(originalDropInfo As IDropInfo, targetitemIsBelowCursor As Boolean)


        _TargetitemIsBelowInsertCursor = targetitemIsBelowCursor
        _DropInfo = originalDropInfo

    End Sub

End Class
