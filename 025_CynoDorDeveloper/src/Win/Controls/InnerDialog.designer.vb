Namespace Win.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InnerDialog
    Inherits CynoDor.Developer.Win.Controls.BaseControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.KarteiControlContainer1 = New CynoDor.Developer.Win.Controls.KarteiControlContainer()
        Me.SuspendLayout()
        '
        'KarteiControlContainer1
        '
        Me.KarteiControlContainer1.AutoScroll = True
        Me.KarteiControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KarteiControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.KarteiControlContainer1.Name = "KarteiControlContainer1"
        Me.KarteiControlContainer1.TabIndex = 0
        '
        'InnerDialog
        '
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.KarteiControlContainer1)
        Me.Name = "InnerDialog"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents KarteiControlContainer1 As CynoDor.Developer.Win.Controls.KarteiControlContainer
End Class
End Namespace
