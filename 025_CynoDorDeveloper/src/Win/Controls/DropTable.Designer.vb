Namespace Win.Controls
Partial Class DropTable
    Inherits BaseLabeled

    'Control überschreibt Dispose, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
        If pDisposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(pDisposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ComboBox As Infragistics.Win.UltraWinGrid.UltraCombo

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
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
