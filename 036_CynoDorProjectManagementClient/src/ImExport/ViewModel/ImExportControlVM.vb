Imports CynoDor.SharedUI.ViewModel

Namespace ImExport.ViewModel
  Public Class ImExportControlVM
    Inherits ViewModelBase

  End Class
End Namespace
