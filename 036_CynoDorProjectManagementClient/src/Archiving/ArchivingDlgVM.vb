Imports CynoDor.SharedUI.ViewModel

Namespace Archiving
  Public Class ArchivingDlgVM
    Inherits ViewModelBase

    Public Property Owner As ArchivingDlg

  End Class
End Namespace
