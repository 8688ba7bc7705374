Imports System.Windows.Controls

Namespace Manager
Partial Public Class MacroWindowContentControl
    Inherits UserControl



End Class

Partial Public Class MacroTextContentControl
    Inherits UserControl

End Class
End Namespace
