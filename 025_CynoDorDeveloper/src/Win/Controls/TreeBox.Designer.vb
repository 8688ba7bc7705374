Imports Infragistics.Win.UltraWinEditors

Namespace Win.Controls
	<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
	Partial Class TreeBox
		Inherits BaseLabeled

		'UserControl1 overrides dispose to clean up the component list.
		Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
			If pDisposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(pDisposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		Friend WithEvents Cmb1 As Infragistics.Win.UltraWinEditors.UltraTextEditor

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()>
		Private Sub InitializeComponent()
			Dim EditorButton1 As DropDownEditorButton = New DropDownEditorButton("TreeView")
			Me.Cmb1 = New UltraTextEditor()
			CType(Me.Cmb1, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'Cmb1
			'
			Me.Cmb1.AutoSize = False
			EditorButton1.Key = "TreeView"
			EditorButton1.RightAlignDropDown = Infragistics.Win.DefaultableBoolean.False
			Me.Cmb1.ButtonsRight.Add(EditorButton1)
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
