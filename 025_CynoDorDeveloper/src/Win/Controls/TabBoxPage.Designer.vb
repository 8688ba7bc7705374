Namespace Win.Controls

  Partial Class TabBoxPage
    Inherits Infragistics.Win.UltraWinTabControl.UltraTabPageControl

    Protected Overrides Sub Dispose(disposing As Boolean)
      If disposing Then
        If components IsNot Nothing Then
          components.Dispose()
        End If
      End If
      MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
      Me.Name = "TabBoxPage"
    End Sub

  End Class

End Namespace
