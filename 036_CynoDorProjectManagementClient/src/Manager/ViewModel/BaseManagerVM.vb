' Base class for manager view-models. Setting Argument rebuilds RelationTypeFilter from a
' "RelationTypeFilter=..." prefix. Subclasses share ContextType, Groups and User.
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace Manager.ViewModel
  Public MustInherit Class BaseManagerVM
    Inherits ViewModelBase

    Protected Property RelationTypeFilter As BL.RelationTypeFilterCollection = New BL.RelationTypeFilterCollection()
    Private _argument As String

    Public Overridable Property Argument As String
      Get
        Return _argument
      End Get
      Set
        _argument = value
        RelationTypeFilter.Clear()
        If Argument.IsNotEmpty AndAlso Argument.StartsWithIC("RelationTypeFilter") Then
          ' Only the text before the first ";" is read, so "RelationTypeFilter=A,B;Other=C" adds
          ' "A" and "B". The filter is cleared first, so each assignment replaces the old entries
          ' rather than adding to them.
          RelationTypeFilter.AddRange(Argument.Split(";"c)(0).Split("="c)(1).Split(","c))
        End If
      End Set
    End Property

    Public Overridable Property ContextType As ContextType
    Public Overridable Property Groups As List(Of Group)
    Public Overridable Property User As User
  End Class
End Namespace
