Namespace Win.Controls

  Partial Class StyleBox
    Inherits BaseLabeled

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
      Dim DropDownEditorButton1 As Infragistics.Win.UltraWinEditors.DropDownEditorButton = New Infragistics.Win.UltraWinEditors.DropDownEditorButton("DropTree")
      Me.Combobox = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
      CType(Me.Combobox, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'Combobox
      '
      Me.Combobox.AutoSize = False
      DropDownEditorButton1.Key = "DropTree"
      DropDownEditorButton1.RightAlignDropDown = Infragistics.Win.DefaultableBoolean.[False]
      Me.Combobox.ButtonsRight.Add(DropDownEditorButton1)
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

    Friend WithEvents Combobox As Infragistics.Win.UltraWinEditors.UltraTextEditor

  End Class

End Namespace
