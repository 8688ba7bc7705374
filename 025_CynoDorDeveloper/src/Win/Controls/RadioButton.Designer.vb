Namespace Win.Controls
    Partial Class RadioButton
        Inherits BaseLabeled

        Private components As System.ComponentModel.IContainer
        Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.RadioButton1 = New System.Windows.Forms.RadioButton()
            Me.SuspendLayout()
            '
            'RadioButton1
            '
            Me.RadioButton1.AutoSize = True
            Me.RadioButton1.Location = New System.Drawing.Point(0, 0)
            Me.RadioButton1.Name = "RadioButton1"
            Me.RadioButton1.Size = New System.Drawing.Size(14, 13)
            Me.RadioButton1.TabIndex = 1
            Me.RadioButton1.TabStop = True
            Me.RadioButton1.UseVisualStyleBackColor = True
            '
            'RadioButton
            '
            Me.BackColor = System.Drawing.Color.Transparent
            Me.Controls.Add(Me.RadioButton1)
            Me.Name = "RadioButton"
            Me.Controls.SetChildIndex(Me.RadioButton1, 0)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
    End Class
End Namespace
