Imports CynoDor.SharedUI.DragDrop
Imports CynoDor.SharedUI.ViewModel

Namespace UserManagement.ViewModel

  Partial Public Class UserManagementVM
    Inherits ViewModelBase
    Implements IDropTarget

  End Class

End Namespace
