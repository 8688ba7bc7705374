Imports System.Windows.Controls

Namespace Controls.LoadingControl
Partial Public Class Block
    Inherits UserControl
End Class
End Namespace
