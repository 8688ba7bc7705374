Namespace Win.Controls
    Partial Class PictureBox
        Inherits BaseLabeled

        Private components As System.ComponentModel.IContainer

        Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
            If pDisposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(pDisposing)
        End Sub

        Friend WithEvents Pic1 As Infragistics.Win.UltraWinEditors.UltraPictureBox
        Friend WithEvents ToolTip1 As ToolTip

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim Appearance1 As New Infragistics.Win.Appearance()
            Me.Pic1 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
            Me.ToolTip1 = New ToolTip(Me.components)
            Me.SuspendLayout()
            ' 
            ' Pic1
            ' 
            Appearance1.Cursor = Cursors.Hand
            Me.Pic1.Appearance = Appearance1
            Me.Pic1.BackColor = SystemColors.ControlLightLight
            Me.Pic1.BorderShadowColor = Color.Empty
            Me.Pic1.Cursor = Cursors.Default
            Me.Pic1.Dock = DockStyle.Fill
            Me.Pic1.Location = New Point(0, 0)
            Me.Pic1.Name = "Pic1"
            Me.Pic1.Size = New Size(304, 120)
            Me.Pic1.TabIndex = 9
            Me.Controls.Add(Me.Pic1)
            ' 
            ' PictureBox
            ' 
            Me.Name = "PictureBox"
            Me.Controls.SetChildIndex(Me.Pic1, 0)
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
