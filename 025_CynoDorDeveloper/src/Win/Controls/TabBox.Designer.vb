Namespace Win.Controls

  Partial Class TabBox
    Inherits BaseLabeled

    Protected Overrides Sub Dispose(disposing As Boolean)
      If disposing Then
        If components IsNot Nothing Then
          components.Dispose()
        End If
      End If
      MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
      Me.Tbc1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
      Me.TctSharedControlsPage = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
      CType(Me.Tbc1, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.Tbc1.SuspendLayout()
      Me.SuspendLayout()
      '
      'Tbc1
      '
      Me.Tbc1.BackColorInternal = System.Drawing.SystemColors.Control
      Me.Tbc1.Controls.Add(Me.TctSharedControlsPage)
      Me.Tbc1.Location = New System.Drawing.Point(17, 54)
      Me.Tbc1.Name = "Tbc1"
      Me.Tbc1.SharedControlsPage = Me.TctSharedControlsPage
      Me.Tbc1.Size = New System.Drawing.Size(200, 100)
      Me.Tbc1.TabIndex = 9
      '
      'TctSharedControlsPage
      '
      Me.TctSharedControlsPage.Location = New System.Drawing.Point(1, 20)
      Me.TctSharedControlsPage.Name = "TctSharedControlsPage"
      Me.TctSharedControlsPage.Size = New System.Drawing.Size(196, 77)
      '
      'TabBox
      '
      Me.Controls.Add(Me.Tbc1)
      Me.Name = "TabBox"
      Me.Controls.SetChildIndex(Me.Tbc1, 0)
      CType(Me.Tbc1, System.ComponentModel.ISupportInitialize).EndInit()
      Me.Tbc1.ResumeLayout(False)
      Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tbc1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents TctSharedControlsPage As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage

  End Class

End Namespace
