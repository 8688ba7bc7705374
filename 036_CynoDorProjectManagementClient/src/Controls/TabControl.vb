Namespace Controls
''' <summary>
''' Derives from the WPF TabControl without adding or overriding any members, so it behaves exactly
''' like the base control.
''' </summary>
Public Class TabControl
    Inherits System.Windows.Controls.TabControl

End Class
End Namespace
