Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
  ''' <summary>
  ''' Entry of the table browser list (file or database table).
  ''' </summary>
  Public Class TableItem
    Inherits ViewModelBase

  End Class
End Namespace
