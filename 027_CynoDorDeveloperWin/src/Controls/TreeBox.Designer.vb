Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TreeBox
    Inherits BaseLabeled

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(pDisposing As Boolean)
        If pDisposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(pDisposing)
    End Sub
    Friend WithEvents Cmb1 As Infragistics.Win.UltraWinEditors.UltraTextEditor

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DropDownEditorButton1 As Infragistics.Win.UltraWinEditors.DropDownEditorButton = New Infragistics.Win.UltraWinEditors.DropDownEditorButton("TreeView")
        Me.Cmb1 = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        CType(Me.Cmb1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cmb1
        '
        Me.Cmb1.AutoSize = False
        DropDownEditorButton1.Key = "TreeView"
        DropDownEditorButton1.RightAlignDropDown = Infragistics.Win.DefaultableBoolean.[False]
        Me.Cmb1.ButtonsRight.Add(DropDownEditorButton1)
        Me.Cmb1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cmb1.Location = New System.Drawing.Point(0, 0)
        Me.Cmb1.Name = "Cmb1"
        Me.Cmb1.Size = New System.Drawing.Size(304, 120)
        Me.Cmb1.TabIndex = 17
        Me.Cmb1.Text = "Daten"
        '
        'TreeBox
        '
        Me.Controls.Add(Me.Cmb1)
        Me.Name = "TreeBox"
        Me.Controls.SetChildIndex(Me.Cmb1, 0)
        CType(Me.Cmb1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
