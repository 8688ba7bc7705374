' A tree node that only shows a text message and can hold child nodes sorted by name. Name returns
' Message, so sorting children by "Name" orders message nodes alphabetically by their text. The
' Children getter applies an ascending "Name" sort to the default collection view of the base
' collection before returning it, and any exception there is swallowed. Nodes built with a message
' start expanded.
Imports System.Collections.ObjectModel
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.Windows.ViewModel
Imports System.ComponentModel
Imports CynoDor.Contracts.Management
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Contracts
Imports System.Data.Entity.Core
Imports CynoDor.UpdateBase.Lib
Imports CynoDor.SharedUI

Namespace Windows.ViewModel
    Public Class MessageTreeViewItemModel : Inherits TreeViewItemViewModel
        Public Property Message As String
        ''' <summary>
        ''' Returns the message text so the "Name" sort in Children has a value to compare. Assigned
        ''' values are ignored.
        ''' </summary>
        Public Overloads Property Name As String
            Set(value As String)

            End Set
            Get
                Return Message
            End Get
        End Property

        Public Sub New()
            ' Creates a node with no parent, passing True to the base constructor just as the
            ' message constructor does.
            MyBase.New(Nothing, True)
        End Sub

        Public Sub New(message As String, parent As TreeViewItemViewModel)
            MyBase.New(parent, True)
            Me.Message = message
            Me.IsExpanded = True
        End Sub

        Protected Overrides Sub LoadChildren()

        End Sub

        Dim _childrenView As System.Windows.Data.CollectionView
        Overloads Property Children As ObservableCollection(Of TreeViewItemViewModel)
            Get

                Try
                    ' The default view is shared by everything bound to the same collection, so
                    ' the sort applies to every control showing these children.
                    _childrenView = System.Windows.Data.CollectionViewSource.GetDefaultView(MyBase.Children)
                    Dim sorts As New SortDescription("Name", ListSortDirection.Ascending)
                    _childrenView.SortDescriptions.Add(sorts)
                Catch

                End Try
                Return MyBase.Children
            End Get
            Set(value As ObservableCollection(Of TreeViewItemViewModel))
                MyBase.Children = value
                Me.RaisePropertyChanged(Function() Children)
            End Set
        End Property

        Public Sub RefreshChildren()

        End Sub

    End Class

End Namespace
