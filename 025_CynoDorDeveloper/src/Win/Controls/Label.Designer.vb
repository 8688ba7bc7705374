Namespace Win.Controls
Partial Class Label
    Inherits BaseControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (components IsNot Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Lbl1 As System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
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
