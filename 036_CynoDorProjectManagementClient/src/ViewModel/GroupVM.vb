Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' A group as the macro view model lists it (the groups of the context).
  ''' </summary>
  Public Class GroupVM
    Inherits ViewModelBase

    Public Sub New()
    End Sub

    Public Sub New(group As Group)
      Me.Group = group
    End Sub

    Public Property Group As Group

    Public ReadOnly Property Name As String
      Get
        Return If(Group Is Nothing, String.Empty, Group.Name)
      End Get
    End Property

  End Class
End Namespace
