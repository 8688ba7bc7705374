Namespace Controls.LoadingControl
Partial Public Class Block
    Inherits System.Windows.Controls.UserControl
    
End Class
End Namespace
