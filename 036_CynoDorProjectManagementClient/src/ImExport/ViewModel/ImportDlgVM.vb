Imports CynoDor.SharedUI.ViewModel

Namespace ImExport.ViewModel
  Public Class ImportDlgVM
    Inherits ViewModelBase

  End Class
End Namespace
