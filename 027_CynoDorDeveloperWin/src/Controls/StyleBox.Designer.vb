Namespace Controls
Partial Class StyleBox
    Inherits BaseLabeled

    Friend WithEvents Combobox As Infragistics.Win.UltraWinEditors.UltraTextEditor

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim brighButton As Infragistics.Win.UltraWinEditors.DropDownEditorButton = New Infragistics.Win.UltraWinEditors.DropDownEditorButton("DropTree")
        Me.Combobox = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        CType(Me.Combobox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Combobox
        '
        Me.Combobox.AutoSize = False
        brighButton.Key = "DropTree"
        brighButton.RightAlignDropDown = Infragistics.Win.DefaultableBoolean.[False]
        Me.Combobox.ButtonsRight.Add(brighButton)
        Me.Combobox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Combobox.Location = New System.Drawing.Point(0, 0)
        Me.Combobox.Name = "Combobox"
        Me.Combobox.Size = New System.Drawing.Size(304, 120)
        Me.Combobox.TabIndex = 17
        Me.Combobox.Text = "Daten"
        '
        'Style
        '
        Me.Controls.Add(Me.Combobox)
        Me.Name = "Style"
        Me.Controls.SetChildIndex(Me.Combobox, 0)
        CType(Me.Combobox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
