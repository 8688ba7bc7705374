Namespace Win.Controls
    Partial Class SpecialButton
        Inherits BaseButton

        Private components As System.ComponentModel.IContainer

        Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
            If pDisposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(pDisposing)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
        End Sub
    End Class
End Namespace
