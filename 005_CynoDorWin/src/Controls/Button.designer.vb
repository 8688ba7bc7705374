Namespace Controls
Partial Class Button
    Inherits Infragistics.Win.Misc.UltraButton

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If (Not (components) Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Button
        '
        Me.ShowFocusRect = False
        Me.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
