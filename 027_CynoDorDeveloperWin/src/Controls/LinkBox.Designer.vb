Namespace Controls
    Partial Class LinkBox
        Inherits BaseControl

        Private components As System.ComponentModel.IContainer

        Protected Overrides Sub Dispose(pDisposing As Boolean)
            If pDisposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(pDisposing)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            Me.Name = "LinkBox"
            Me.ResumeLayout(False)
        End Sub

    End Class
End Namespace
