Namespace Win.Dialogs
Partial Class InfoDialog
#Region " Vom Windows Form-Designer generierter Code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Line As System.Windows.Forms.GroupBox
    Friend WithEvents LinkCynoDor As System.Windows.Forms.LinkLabel
    Friend WithEvents lblApp As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lsvGcf As System.Windows.Forms.ListView
    Friend WithEvents lblConfig As System.Windows.Forms.Label
    Friend WithEvents btnOK As CynoDor.Win.Controls.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InfoDialog))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.lblApp = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.Line = New System.Windows.Forms.GroupBox()
        Me.LinkCynoDor = New System.Windows.Forms.LinkLabel()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnOK = New CynoDor.Win.Controls.Button()
        Me.lsvGcf = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblConfig = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'picIcon
        '
        resources.ApplyResources(Me.picIcon, "picIcon")
        Me.picIcon.Name = "picIcon"
        Me.picIcon.TabStop = False
        '
        'lblApp
        '
        resources.ApplyResources(Me.lblApp, "lblApp")
        Me.lblApp.Name = "lblApp"
        '
        'lblVersion
        '
        resources.ApplyResources(Me.lblVersion, "lblVersion")
        Me.lblVersion.Name = "lblVersion"
        '
        'Line
        '
        resources.ApplyResources(Me.Line, "Line")
        Me.Line.Name = "Line"
        Me.Line.TabStop = False
        '
        'LinkCynoDor
        '
        resources.ApplyResources(Me.LinkCynoDor, "LinkCynoDor")
        Me.LinkCynoDor.Name = "LinkCynoDor"
        Me.LinkCynoDor.TabStop = True
        Me.ToolTips.SetToolTip(Me.LinkCynoDor, resources.GetString("LinkCynoDor.ToolTip"))
        '
        'lblCopyright
        '
        resources.ApplyResources(Me.lblCopyright, "lblCopyright")
        Me.lblCopyright.Name = "lblCopyright"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColorInternal = System.Drawing.SystemColors.Control
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.Name = "btnOK"
        Me.btnOK.ShowFocusRect = False
        Me.btnOK.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'lsvGcf
        '
        resources.ApplyResources(Me.lsvGcf, "lsvGcf")
        Me.lsvGcf.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lsvGcf.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lsvGcf.GridLines = True
        Me.lsvGcf.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lsvGcf.MultiSelect = False
        Me.lsvGcf.Name = "lsvGcf"
        Me.lsvGcf.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lsvGcf.UseCompatibleStateImageBehavior = False
        Me.lsvGcf.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'lblConfig
        '
        resources.ApplyResources(Me.lblConfig, "lblConfig")
        Me.lblConfig.Name = "lblConfig"
        '
        'InfoDialog
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(182, Byte), Integer), CType(CType(196, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.Controls.Add(Me.lblConfig)
        Me.Controls.Add(Me.lsvGcf)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblApp)
        Me.Controls.Add(Me.LinkCynoDor)
        Me.Controls.Add(Me.Line)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "InfoDialog"
        Me.ShowInTaskbar = False
        Me.ToolTips.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
End Namespace
