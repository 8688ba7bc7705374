Namespace Controls
Partial Class BrowseBox
  Inherits CynoDor.Developer.Win.Controls.BaseLabeled

  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

#Region "Windows Form Designer generated code"

  Private components As System.ComponentModel.IContainer

  Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
    If pDisposing Then
      If Not components Is Nothing Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(pDisposing)
  End Sub

  Friend WithEvents TxtBox As Infragistics.Win.UltraWinEditors.UltraTextEditor
  Friend WithEvents LstBox As System.Windows.Forms.ListBox
  Friend DropDownButton As Infragistics.Win.UltraWinEditors.DropDownEditorButton

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.DropDownButton = New Infragistics.Win.UltraWinEditors.DropDownEditorButton()
    Me.LstBox = New System.Windows.Forms.ListBox()
    Me.TxtBox = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    CType(Me.TxtBox, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'LstBox
    '
    Me.LstBox.BackColor = System.Drawing.SystemColors.Window
    Me.LstBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
    Me.LstBox.ForeColor = System.Drawing.SystemColors.WindowText
    Me.LstBox.FormattingEnabled = True
    Me.LstBox.ItemHeight = 15
    Me.LstBox.Location = New System.Drawing.Point(0, 0)
    Me.LstBox.Name = "LstBox"
    Me.LstBox.Size = New System.Drawing.Size(304, 4)
    Me.LstBox.Sorted = True
    Me.LstBox.TabIndex = 10
    Me.LstBox.Visible = False
    '
    'DropDownButton
    '
    Me.DropDownButton.AutoFocus = False
    Me.DropDownButton.Control = Me.LstBox
    Me.DropDownButton.RightAlignDropDown = Infragistics.Win.DefaultableBoolean.[False]
    '
    'TxtBox
    '
    Me.TxtBox.ButtonsRight.Add(Me.DropDownButton)
    Me.TxtBox.Location = New System.Drawing.Point(0, 0)
    Me.TxtBox.Multiline = True
    Me.TxtBox.Name = "TxtBox"
    Me.TxtBox.Size = New System.Drawing.Size(304, 120)
    Me.TxtBox.TabIndex = 9
    '
    'ToolTip1
    '
    Me.ToolTip1.ShowAlways = True
    '
    'BrowseBox
    '
    Me.Controls.Add(Me.TxtBox)
    Me.Controls.Add(Me.LstBox)
    Me.Name = "BrowseBox"
    Me.Controls.SetChildIndex(Me.LstBox, 0)
    Me.Controls.SetChildIndex(Me.TxtBox, 0)
    CType(Me.TxtBox, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

#End Region

End Class
End Namespace
