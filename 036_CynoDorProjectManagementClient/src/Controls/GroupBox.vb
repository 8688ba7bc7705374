' Derives from the WPF GroupBox without adding any members.
Namespace Controls
Public Class GroupBox
    Inherits System.Windows.Controls.GroupBox

End Class
End Namespace
