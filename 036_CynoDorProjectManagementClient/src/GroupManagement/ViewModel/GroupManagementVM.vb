' Root node of the group tree: a BaseTreeViewItem with fixed identity values that also holds
' read-only and content-type state, raising a change notification when the content type changes.
Option Explicit On
Option Strict On
Imports CynoDor.Extensions
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.Fehler

Namespace GroupManagement.ViewModel

    Public Class GroupManagementVM
        Inherits BaseTreeViewItem

        Public Property IsReadonlyControl As Boolean
        Private _contentControlType As ContentControlType

        ''' <summary>
        ''' Sets the read-only Id and Hierarchy through their backing fields, giving the root
        ''' Guid.Empty and level 0.
        ''' </summary>
        Public Sub New()
            Order = 0
            Name = "Root"
            _Id = Guid.Empty
            _Hierarchy = 0
            AliasName = String.Empty
        End Sub

        Public Property CurrentContentControlType As ContentControlType

            Get
                Return _contentControlType
            End Get
            Set(value As ContentControlType)
                _contentControlType = value
                RaisePropertyChanged("CurrentContentControlType")
            End Set
        End Property

        Public Overrides Property Order As Integer
        Public Overrides Property Name As String

        Public Overrides ReadOnly Property Id As Guid

        Public Overrides ReadOnly Property Hierarchy As Integer

        Public Overrides Property AliasName As String

        ''' <summary>
        ''' Does nothing, and CanChildMoveUp and CanChildMoveDown always return False, so these
        ''' overrides offer no reordering of the root's children.
        ''' </summary>
        Public Overrides Sub UpdateChildrenOrder(Optional firstOrder As Integer = 1)
        End Sub

        Public Overrides Function CanChildMoveUp(item As BaseTreeViewItem) As Boolean
            Return False
        End Function

        Public Overrides Function CanChildMoveDown(item As BaseTreeViewItem) As Boolean
            Return False
        End Function

    End Class


End Namespace
