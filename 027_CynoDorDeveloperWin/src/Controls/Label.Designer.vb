Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Label
    Inherits BaseControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Lbl1 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Lbl1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Lbl1
        '
        Me.Lbl1.CausesValidation = False
        Me.Lbl1.Location = New System.Drawing.Point(0, 0)
        Me.Lbl1.Name = "Lbl1"
        Me.Lbl1.Size = New System.Drawing.Size(62, 20)
        Me.Lbl1.TabIndex = 0
        Me.Lbl1.Text = "lbl1"
        Me.Lbl1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label
        '
        Me.CausesValidation = False
        Me.Controls.Add(Me.Lbl1)
        Me.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.Name = "Label"
        Me.Size = New System.Drawing.Size(68, 20)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
