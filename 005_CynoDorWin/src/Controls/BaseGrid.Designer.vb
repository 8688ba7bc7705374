Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseGrid
	Inherits System.Windows.Forms.UserControl

	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim Appearance36 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim Appearance46 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Me.Grid = New Infragistics.Win.UltraWinGrid.UltraGrid()
		Me.ContextMenuStrp = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.TsmNew = New System.Windows.Forms.ToolStripMenuItem()
		Me.TsmEdit = New System.Windows.Forms.ToolStripMenuItem()
		Me.TsmDelete = New System.Windows.Forms.ToolStripMenuItem()
		Me.ButtonAdd = New PictureButton(Me.components)
		CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.ContextMenuStrp.SuspendLayout()
		Me.SuspendLayout()
		'
		'Grid
		'
		Me.Grid.ContextMenuStrip = Me.ContextMenuStrp
		Me.Grid.Cursor = System.Windows.Forms.Cursors.Hand
		Appearance3.BackColor = System.Drawing.Color.Transparent
		Appearance3.BorderColor = System.Drawing.SystemColors.ControlDark
		Me.Grid.DisplayLayout.Appearance = Appearance3
		Me.Grid.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
		Me.Grid.DisplayLayout.MaxColScrollRegions = 1
		Me.Grid.DisplayLayout.MaxRowScrollRegions = 1
		Me.Grid.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
		Me.Grid.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
		Me.Grid.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
		Me.Grid.DisplayLayout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.[False]
		Me.Grid.DisplayLayout.Override.AllowGroupMoving = Infragistics.Win.UltraWinGrid.AllowGroupMoving.NotAllowed
		Me.Grid.DisplayLayout.Override.AllowGroupSwapping = Infragistics.Win.UltraWinGrid.AllowGroupSwapping.NotAllowed
		Me.Grid.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
		Me.Grid.DisplayLayout.Override.AllowRowLayoutCellSizing = Infragistics.Win.UltraWinGrid.RowLayoutSizing.None
		Me.Grid.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
		Appearance6.BorderColor = System.Drawing.SystemColors.ControlDark
		Me.Grid.DisplayLayout.Override.CellAppearance = Appearance6
		Me.Grid.DisplayLayout.Override.ColumnSizingArea = Infragistics.Win.UltraWinGrid.ColumnSizingArea.EntireColumn
		Me.Grid.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
		Appearance7.BorderColor = System.Drawing.SystemColors.ControlDark
		Me.Grid.DisplayLayout.Override.RowAppearance = Appearance7
		Me.Grid.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
		Me.Grid.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
		Appearance36.BackColor = System.Drawing.SystemColors.Window
		Appearance36.ForeColor = System.Drawing.SystemColors.WindowText
		Appearance36.Image = PictureButton.PicIndex.Add
		Me.Grid.DisplayLayout.Override.SelectedRowAppearance = Appearance36
		Me.Grid.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
		Me.Grid.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
		Me.Grid.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single
		Me.Grid.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem
		Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Grid.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Grid.Location = New System.Drawing.Point(0, 0)
		Me.Grid.Name = "Grid"
		Me.Grid.Size = New System.Drawing.Size(150, 150)
		Me.Grid.TabIndex = 26
		Me.Grid.Tag = ""
		'
		'ContextMenuStrp
		'
		Me.ContextMenuStrp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmNew, Me.TsmEdit, Me.TsmDelete})
		Me.ContextMenuStrp.Name = "ContextMenuStrip1"
		Me.ContextMenuStrp.Size = New System.Drawing.Size(153, 92)
		'
		'TsmNew
		'
		Me.TsmNew.Name = "TsmNew"
		Me.TsmNew.Size = New System.Drawing.Size(152, 22)
		Me.TsmNew.Text = "Neu"
		'
		'TsmEdit
		'
		Me.TsmEdit.Name = "TsmEdit"
		Me.TsmEdit.Size = New System.Drawing.Size(152, 22)
		Me.TsmEdit.Text = "Bearbeiten"
		'
		'TsmDelete
		'
		Me.TsmDelete.Name = "TsmDelete"
		Me.TsmDelete.Size = New System.Drawing.Size(152, 22)
		Me.TsmDelete.Text = "Löschen"
		'
		'ButtonAdd
		'
		Appearance46.BackColor = System.Drawing.Color.Transparent
		Appearance46.ForeColor = System.Drawing.SystemColors.WindowText
		Appearance46.Image = PictureButton.PicIndex.Add
		Me.ButtonAdd.Appearance = Appearance46
		Me.ButtonAdd.ImageSize = New System.Drawing.Size(10, 10)
		Me.ButtonAdd.ImageTransparentColor = System.Drawing.Color.White
		Me.ButtonAdd.Location = New System.Drawing.Point(0, 0)
		Me.ButtonAdd.Name = "ButtonAdd"
		Me.ButtonAdd.Padding = New System.Drawing.Size(1, 0)
		Me.ButtonAdd.ShowFocusRect = False
		Me.ButtonAdd.Size = New System.Drawing.Size(18, 18)
		Me.ButtonAdd.StandardImage = PictureButton.PicIndex.Add
		Me.ButtonAdd.TabIndex = 27
		Me.ButtonAdd.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
		'
		'BaseGrid
		'
		Me.Controls.Add(Me.ButtonAdd)
		Me.Controls.Add(Me.Grid)
		Me.Name = "BaseGrid"
		CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ContextMenuStrp.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

	Public WithEvents Grid As Infragistics.Win.UltraWinGrid.UltraGrid
	Public WithEvents ContextMenuStrp As System.Windows.Forms.ContextMenuStrip
	Public WithEvents TsmNew As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents TsmEdit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents TsmDelete As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents ButtonAdd As PictureButton
End Class
End Namespace
