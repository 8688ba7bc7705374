Namespace Controls

    Partial Class PictureBox

        Private components As System.ComponentModel.IContainer

        Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
            If pDisposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(pDisposing)
        End Sub

        'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
        'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Me.Pic1 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
            Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
            Me.SuspendLayout()
            '
            'Pic1
            '
            Appearance1.Cursor = System.Windows.Forms.Cursors.Hand
            Me.Pic1.Appearance = Appearance1
            Me.Pic1.BackColor = System.Drawing.SystemColors.ControlLightLight
            Me.Pic1.BorderShadowColor = System.Drawing.Color.Empty
            Me.Pic1.Cursor = System.Windows.Forms.Cursors.Default
            Me.Pic1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Pic1.Location = New System.Drawing.Point(0, 0)
            Me.Pic1.Name = "Pic1"
            Me.Pic1.Size = New System.Drawing.Size(304, 120)
            Me.Pic1.TabIndex = 9
            '
            'PictureBox
            '
            Me.Controls.Add(Me.Pic1)
            Me.Name = "PictureBox"
            Me.Controls.SetChildIndex(Me.Pic1, 0)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents Pic1 As Infragistics.Win.UltraWinEditors.UltraPictureBox
        Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    End Class

End Namespace
