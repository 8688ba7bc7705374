Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
  ''' <summary>
  ''' View model of the table browser.
  ''' </summary>
  Public Class TableBrowserVM
    Inherits ViewModelBase

  End Class
End Namespace
