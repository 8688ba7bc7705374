Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseGridEditUC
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BaseGridEditUC))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.grd1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.btnCancel = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnHelp = New CynoDor.Win.Controls.HelpButton(Me.components)
        Me.btnDelete = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnNew = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnOk = New CynoDor.Win.Controls.Button(Me.components)
        CType(Me.grd1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grd1
        '
        resources.ApplyResources(Me.grd1, "grd1")
        Me.grd1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.grd1.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        Me.grd1.DisplayLayout.MaxRowScrollRegions = 1
        Me.grd1.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
        Me.grd1.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Appearance1.BackColor = System.Drawing.Color.Transparent
        Appearance1.BackColor2 = System.Drawing.Color.Transparent
        Appearance1.BackColorAlpha = Infragistics.Win.Alpha.Opaque
        Appearance1.BackColorDisabled = System.Drawing.Color.Transparent
        Appearance1.BackColorDisabled2 = System.Drawing.Color.Transparent
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.None
        Appearance1.BackHatchStyle = Infragistics.Win.BackHatchStyle.None
        Appearance1.BorderAlpha = Infragistics.Win.Alpha.Opaque
        Appearance1.BorderColor = System.Drawing.Color.Transparent
        Appearance1.BorderColor3DBase = System.Drawing.Color.Transparent
        Appearance1.Cursor = System.Windows.Forms.Cursors.Default
        Appearance1.ForeColor = System.Drawing.Color.Transparent
        Appearance1.ForeColorDisabled = System.Drawing.Color.Transparent
        Appearance1.ForegroundAlpha = Infragistics.Win.Alpha.Opaque
        Appearance1.ImageBackgroundAlpha = Infragistics.Win.Alpha.Opaque
        Appearance1.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Stretched
        Appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance1.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.grd1.DisplayLayout.Override.CellButtonAppearance = Appearance1
        Me.grd1.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.grd1.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.Single
        Me.grd1.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grd1.Name = "grd1"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.ShowFocusRect = False
        Me.btnCancel.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Appearance2.Image = PictureButton.PicIndex.Help
        Me.btnHelp.Appearance = Appearance2
        Me.btnHelp.HelpFileName = Nothing
        Me.btnHelp.ImageTransparentColor = System.Drawing.Color.White
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Padding = New System.Drawing.Size(1, 0)
        Me.btnHelp.ShowFocusRect = False
        Me.btnHelp.StandardImage = PictureButton.PicIndex.Help
        Me.btnHelp.TopicID = 20029
        Me.btnHelp.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.ShowFocusRect = False
        Me.btnDelete.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnNew
        '
        resources.ApplyResources(Me.btnNew, "btnNew")
        Me.btnNew.Name = "btnNew"
        Me.btnNew.ShowFocusRect = False
        Me.btnNew.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Name = "btnOk"
        Me.btnOk.ShowFocusRect = False
        Me.btnOk.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'BaseGridEditUC
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grd1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnOk)
        Me.MinimumSize = New System.Drawing.Size(536, 216)
        Me.Name = "BaseGridEditUC"
        CType(Me.grd1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents grd1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Public WithEvents btnOk As Button
    Public WithEvents btnDelete As Button
    Public WithEvents btnCancel As Button
    Public WithEvents btnHelp As HelpButton
    Public WithEvents btnNew As Button
End Class
End Namespace
