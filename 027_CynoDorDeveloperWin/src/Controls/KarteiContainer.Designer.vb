Namespace Win.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KarteiContainer
    Inherits System.Windows.Forms.UserControl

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
        Me.KarteiButtons = New CynoDor.Developer.Win.Controls.KarteiButtons()
        Me.KarteiHeader = New CynoDor.Developer.Win.Controls.KarteiHeader()
        Me.KarteiControlContainer = New CynoDor.Developer.Win.Controls.KarteiControlContainer()
        Me.SuspendLayout()
        '
        'KarteiButtons1
        '
        Me.KarteiButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.KarteiButtons.Location = New System.Drawing.Point(0, 92)
        Me.KarteiButtons.Name = "KarteiButtons1"
        Me.KarteiButtons.Size = New System.Drawing.Size(350, 58)
        Me.KarteiButtons.TabIndex = 1
        '
        'KarteiHeader1
        '
        Me.KarteiHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.KarteiHeader.Location = New System.Drawing.Point(0, 0)
        Me.KarteiHeader.Name = "KarteiHeader1"
        Me.KarteiHeader.Size = New System.Drawing.Size(350, 28)
        Me.KarteiHeader.TabIndex = 0
        '
        'KarteiControlContainer1
        '
        Me.KarteiControlContainer.AutoScroll = True
        Me.KarteiControlContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KarteiControlContainer.Location = New System.Drawing.Point(0, 28)
        Me.KarteiControlContainer.Name = "KarteiControlContainer1"
        Me.KarteiControlContainer.Size = New System.Drawing.Size(350, 64)
        Me.KarteiControlContainer.TabIndex = 2
        '
        'KarteiContainer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.KarteiControlContainer)
        Me.Controls.Add(Me.KarteiButtons)
        Me.Controls.Add(Me.KarteiHeader)
        Me.MinimumSize = New System.Drawing.Size(350, 150)
        Me.Name = "KarteiContainer"
        Me.Size = New System.Drawing.Size(350, 150)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents KarteiHeader As KarteiHeader
    Friend WithEvents KarteiButtons As KarteiButtons
    Friend WithEvents KarteiControlContainer As KarteiControlContainer

End Class
End Namespace
