Namespace Win.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DialogBox
    Inherits CynoDor.Developer.Win.Controls.BaseBox

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
        If pDisposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(pDisposing)
    End Sub

    Friend WithEvents DialogGrid As CynoDor.Win.Controls.BaseDialogGrid
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DialogGrid = New CynoDor.Win.Controls.BaseDialogGrid
        Me.SuspendLayout()
        '
        'DialogGrid
        '
        Me.DialogGrid.DataSource = Nothing
        Me.DialogGrid.Location = New System.Drawing.Point(67, 60)
        Me.DialogGrid.Name = "grid"
        Me.DialogGrid.Size = New System.Drawing.Size(150, 150)
        Me.DialogGrid.TabIndex = 8
        '
        'DialogBox
        '
        Me.Controls.Add(Me.DialogGrid)
        Me.Name = "DialogBox"
        Me.Controls.SetChildIndex(Me.DialogGrid, 0)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
