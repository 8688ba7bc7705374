Imports CynoDor.SharedUI.ViewModel

Namespace ViewModel
  ''' <summary>
  ''' Entry of the list of the name dialog.
  ''' </summary>
  Public Class ProtokollVM
    Inherits ViewModelBase

  End Class
End Namespace
