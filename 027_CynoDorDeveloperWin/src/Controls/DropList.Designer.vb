Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DropList
  Inherits BaseLabeled

#Region " Vom Komponenten-Designer generierter Code "

  'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
    If pDisposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(pDisposing)
  End Sub

  'Wird vom Komponenten-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
  'Das Bearbeiten ist mit dem Komponenten-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  Friend WithEvents ComboBox As Infragistics.Win.UltraWinEditors.UltraComboEditor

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
    Me.Controls.Add(Me.ComboBox)
    '
    'DropList
    '
    Me.Name = "DropList"
    Me.Controls.SetChildIndex(Me.ComboBox, 0)
    CType(Me.ComboBox, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

#End Region

End Class
End Namespace
