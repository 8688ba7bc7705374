Namespace Controls
Partial Class DropTable
    Inherits BaseLabeled

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
        If pDisposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(pDisposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ComboBox As Infragistics.Win.UltraWinGrid.UltraCombo

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ComboBox = New Infragistics.Win.UltraWinGrid.UltraCombo()
        CType(Me.ComboBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboBox
        '
        Me.ComboBox.AutoSize = False
        Me.ComboBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.ComboBox.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.ComboBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBox.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        Me.ComboBox.Location = New System.Drawing.Point(0, 0)
        Me.ComboBox.Name = "ComboBox"
        Me.ComboBox.Size = New System.Drawing.Size(304, 22)
        Me.ComboBox.TabIndex = 5

        '
        'DropTable
        '
        Me.Controls.Add(Me.ComboBox)
        Me.Name = "DropTable"
        Me.Controls.SetChildIndex(Me.ComboBox, 0)
        CType(Me.ComboBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
