Imports CynoDor.Developer.Win
Imports System.ComponentModel
Imports CynoDor.Win.Controls
Imports Infragistics.Win.UltraWinGrid 
Imports Infragistics.Win.Misc

Namespace Global.CynoDor.Developer.PlugIn.Kanal

    Partial Class DVDStarterDLG
        Inherits System.Windows.Forms.Form

        'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Erforderlich für den Windows Form-Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents grd1 As Infragistics.Win.UltraWinGrid.UltraGrid
        Friend WithEvents btnClose As CynoDor.Win.Controls.Button
        Friend WithEvents btnHelp As PictureButton
        Friend WithEvents btnShow As CynoDor.Win.Controls.Button

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Table1", -1)
            Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("S1")
            Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("S2")
            Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("S3")
            Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("S4", -1, Nothing, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, False)
            Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Me.grd1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
            Me.btnClose = New CynoDor.Win.Controls.Button()
            Me.btnHelp = New CynoDor.Win.Controls.PictureButton()
            Me.btnShow = New CynoDor.Win.Controls.Button()
            CType(Me.grd1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'grd1
            '
            Me.grd1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.grd1.Cursor = System.Windows.Forms.Cursors.Hand
            Appearance1.BorderColor = System.Drawing.SystemColors.ControlDark
            Me.grd1.DisplayLayout.Appearance = Appearance1
            Me.grd1.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
            UltraGridColumn1.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            UltraGridColumn1.Header.VisiblePosition = 0
            UltraGridColumn1.Width = 132
            UltraGridColumn2.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            UltraGridColumn2.Header.VisiblePosition = 1
            UltraGridColumn2.Width = 143
            UltraGridColumn3.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            UltraGridColumn3.Header.VisiblePosition = 2
            UltraGridColumn3.Width = 74
            UltraGridColumn4.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            UltraGridColumn4.Header.VisiblePosition = 3
            UltraGridColumn4.Width = 30
            UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3, UltraGridColumn4})
            Me.grd1.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
            Me.grd1.DisplayLayout.MaxColScrollRegions = 1
            Me.grd1.DisplayLayout.MaxRowScrollRegions = 1
            Appearance2.BackColor = System.Drawing.SystemColors.ControlLightLight
            Appearance2.ForeColor = System.Drawing.Color.Black
            Me.grd1.DisplayLayout.Override.ActiveRowAppearance = Appearance2
            Me.grd1.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
            Me.grd1.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
            Me.grd1.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
            Me.grd1.DisplayLayout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.[False]
            Me.grd1.DisplayLayout.Override.AllowGroupMoving = Infragistics.Win.UltraWinGrid.AllowGroupMoving.NotAllowed
            Me.grd1.DisplayLayout.Override.AllowGroupSwapping = Infragistics.Win.UltraWinGrid.AllowGroupSwapping.NotAllowed
            Me.grd1.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
            Me.grd1.DisplayLayout.Override.AllowRowLayoutCellSizing = Infragistics.Win.UltraWinGrid.RowLayoutSizing.None
            Me.grd1.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
            Appearance3.BorderColor = System.Drawing.SystemColors.ControlDark
            Me.grd1.DisplayLayout.Override.CellAppearance = Appearance3
            Me.grd1.DisplayLayout.Override.ColumnSizingArea = Infragistics.Win.UltraWinGrid.ColumnSizingArea.EntireColumn
            Me.grd1.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
            Appearance4.BorderColor = System.Drawing.SystemColors.ControlDark
            Me.grd1.DisplayLayout.Override.RowAppearance = Appearance4
            Me.grd1.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
            Me.grd1.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
            Appearance5.BackColor = System.Drawing.SystemColors.ControlLightLight
            Me.grd1.DisplayLayout.Override.SelectedRowAppearance = Appearance5
            Me.grd1.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
            Me.grd1.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
            Me.grd1.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.[Single]
            Me.grd1.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem
            Me.grd1.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
            Me.grd1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.grd1.Location = New System.Drawing.Point(0, 0)
            Me.grd1.Name = "grd1"
            Me.grd1.Size = New System.Drawing.Size(400, 192)
            Me.grd1.TabIndex = 26
            Me.grd1.Tag = ""
            '
            'btnClose
            '
            Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnClose.Location = New System.Drawing.Point(96, 200)
            Me.btnClose.Name = "btnClose"
            Me.btnClose.ShowFocusRect = False
            Me.btnClose.Size = New System.Drawing.Size(80, 23)
            Me.btnClose.TabIndex = 27
            Me.btnClose.Text = "Schließen"
            '
            'btnHelp
            '
            Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Appearance6.Image = CynoDor.Win.Controls.PictureButton.PicIndex.Help
            Me.btnHelp.Appearance = Appearance6
            Me.btnHelp.ImageTransparentColor = System.Drawing.Color.White
            Me.btnHelp.Location = New System.Drawing.Point(368, 200)
            Me.btnHelp.Name = "btnHelp"
            Me.btnHelp.Padding = New System.Drawing.Size(1, 0)
            Me.btnHelp.ShowFocusRect = False
            Me.btnHelp.Size = New System.Drawing.Size(24, 23)
            Me.btnHelp.StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.Help
            Me.btnHelp.TabIndex = 28
            '
            'btnShow
            '
            Me.btnShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnShow.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnShow.Location = New System.Drawing.Point(8, 200)
            Me.btnShow.Name = "btnShow"
            Me.btnShow.ShowFocusRect = False
            Me.btnShow.Size = New System.Drawing.Size(80, 23)
            Me.btnShow.TabIndex = 29
            Me.btnShow.Text = "Anzeigen"
            '
            'DVDStarterDLG
            '
            Me.AcceptButton = Me.btnShow
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnClose
            Me.ClientSize = New System.Drawing.Size(400, 230)
            Me.Controls.Add(Me.btnShow)
            Me.Controls.Add(Me.btnClose)
            Me.Controls.Add(Me.btnHelp)
            Me.Controls.Add(Me.grd1)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "DVDStarterDLG"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "DVD"
            CType(Me.grd1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
    End Class

End Namespace
