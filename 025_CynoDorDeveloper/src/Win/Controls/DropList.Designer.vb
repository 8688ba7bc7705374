Namespace Win.Controls
Partial Class DropList
    Inherits BaseLabeled

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
        If pDisposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(pDisposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ComboBox As Infragistics.Win.UltraWinEditors.UltraComboEditor
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ComboBox = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        CType(Me.ComboBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboBox
        '
        Me.ComboBox.AutoComplete = True
        Me.ComboBox.AutoSize = False
        Me.ComboBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBox.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.ComboBox.Location = New System.Drawing.Point(0, 0)
        Me.ComboBox.Name = "ComboBox"
        Me.ComboBox.Size = New System.Drawing.Size(304, 21)
        Me.ComboBox.TabIndex = 0
        '
        'DropList
        '
        Me.Controls.Add(Me.ComboBox)
        Me.Name = "DropList"
        Me.Controls.SetChildIndex(Me.ComboBox, 0)
        CType(Me.ComboBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
