Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
  Public Class MetaDataControlVM
    Inherits ViewModelBase

    Public Property Owner As MetaDataControl

  End Class
End Namespace
