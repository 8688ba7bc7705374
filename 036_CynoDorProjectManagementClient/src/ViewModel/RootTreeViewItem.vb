' Stands for the top of the group tree: a fixed node named "/" that starts expanded and with no
' children.
Namespace ViewModel
    Public Class RootTreeViewItem
        Inherits BaseGroupTreeViewItem
        ''' <summary>
        ''' Children are cleared after the base constructor runs, so the root always starts with an
        ''' empty child list.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.IsExpanded = True
            Me.Children.Clear()
        End Sub
        ''' <summary>
        ''' AliasName and Name both always read "/", and their setters discard any value, so
        ''' renaming the root has no effect.
        ''' </summary>
        Public Overrides Property AliasName As String
            Get
                Return "/"
            End Get
            Set(value As String)

            End Set
        End Property
        Public Overrides ReadOnly Property Hierarchy As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        ''' <summary>
        ''' The root's ID is always Guid.Empty and its order always 0, whatever is assigned.
        ''' </summary>
        Public Overrides ReadOnly Property Id As Guid
            Get
                Return Guid.Empty
            End Get
        End Property

        Public Overrides Property Name As String
            Get
                Return "/"
            End Get
            Set(value As String)

            End Set
        End Property

        Public Overrides Property Order As Integer
            Get
                Return 0
            End Get
            Set(value As Integer)

            End Set
        End Property

        Public Overrides Sub UpdateChildrenOrder(Optional firstOrder As Integer = 1)
            Throw New NotImplementedException()
        End Sub

        Protected Overrides Sub SetIsChecked(ByVal value As Nullable(Of Boolean))
            Throw New NotImplementedException()
        End Sub

        Protected Friend Overrides Sub SetIsChecked(ByVal value As Nullable(Of Boolean), updateChildren As Boolean, updateParent As Boolean)
            Throw New NotImplementedException()
        End Sub

        Protected Overrides Function GetIsChecked() As Nullable(Of Boolean)
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
