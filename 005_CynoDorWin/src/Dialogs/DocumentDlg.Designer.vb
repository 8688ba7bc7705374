Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DocumentDLG
    Inherits BaseDLG

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlScroll As System.Windows.Forms.Panel
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents pnlClose As System.Windows.Forms.Panel
    Friend WithEvents btnClose As CynoDor.Win.Controls.Button
    Friend WithEvents btnHelp As CynoDor.Win.Controls.HelpButton
    Friend WithEvents btnOK As CynoDor.Win.Controls.Button
    Friend WithEvents btnDelete As CynoDor.Win.Controls.Button
    Friend WithEvents picBox As System.Windows.Forms.PictureBox
    Friend WithEvents txtFile As CynoDor.Win.Controls.TextBox
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents lblExecute As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlDelete As System.Windows.Forms.Panel
    Friend WithEvents pnlOK As System.Windows.Forms.Panel
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents lblFile As System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DocumentDLG))
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.pnlScroll = New System.Windows.Forms.Panel()
        Me.PnlPreview = New System.Windows.Forms.Panel()
        Me.picBox = New System.Windows.Forms.PictureBox()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.BtnBrowse = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.lblExecute = New System.Windows.Forms.LinkLabel()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.RbtFolder = New System.Windows.Forms.RadioButton()
        Me.RbtLink = New System.Windows.Forms.RadioButton()
        Me.RbtFile = New System.Windows.Forms.RadioButton()
        Me.txtFile = New CynoDor.Win.Controls.TextBox(Me.components)
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.pnlClose = New System.Windows.Forms.Panel()
        Me.btnHelp = New CynoDor.Win.Controls.HelpButton(Me.components)
        Me.btnClose = New CynoDor.Win.Controls.Button(Me.components)
        Me.pnlDelete = New System.Windows.Forms.Panel()
        Me.btnDelete = New CynoDor.Win.Controls.Button(Me.components)
        Me.pnlOK = New System.Windows.Forms.Panel()
        Me.btnOK = New CynoDor.Win.Controls.Button(Me.components)
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.FolderBrowserDlg = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.pnlScroll.SuspendLayout()
        Me.PnlPreview.SuspendLayout()
        CType(Me.picBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.pnlClose.SuspendLayout()
        Me.pnlDelete.SuspendLayout()
        Me.pnlOK.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblFile
        '
        resources.ApplyResources(Me.lblFile, "lblFile")
        Me.lblFile.Name = "lblFile"
        '
        'pnlScroll
        '
        resources.ApplyResources(Me.pnlScroll, "pnlScroll")
        Me.pnlScroll.Controls.Add(Me.PnlPreview)
        Me.pnlScroll.Controls.Add(Me.pnlMain)
        Me.pnlScroll.Name = "pnlScroll"
        '
        'PnlPreview
        '
        Me.PnlPreview.Controls.Add(Me.picBox)
        resources.ApplyResources(Me.PnlPreview, "PnlPreview")
        Me.PnlPreview.Name = "PnlPreview"
        '
        'picBox
        '
        resources.ApplyResources(Me.picBox, "picBox")
        Me.picBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picBox.Name = "picBox"
        Me.picBox.TabStop = False
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.BtnBrowse)
        Me.pnlMain.Controls.Add(Me.lblExecute)
        Me.pnlMain.Controls.Add(Me.picIcon)
        Me.pnlMain.Controls.Add(Me.RbtFolder)
        Me.pnlMain.Controls.Add(Me.RbtLink)
        Me.pnlMain.Controls.Add(Me.RbtFile)
        Me.pnlMain.Controls.Add(Me.txtFile)
        Me.pnlMain.Controls.Add(Me.lblFile)
        resources.ApplyResources(Me.pnlMain, "pnlMain")
        Me.pnlMain.Name = "pnlMain"
        '
        'BtnBrowse
        '
        resources.ApplyResources(Me.BtnBrowse, "BtnBrowse")
        Appearance2.Image = CType(resources.GetObject("Appearance2.Image"), Object)
        Me.BtnBrowse.Appearance = Appearance2
        Me.BtnBrowse.ImageTransparentColor = System.Drawing.Color.White
        Me.BtnBrowse.Name = "BtnBrowse"
        Me.BtnBrowse.Padding = New System.Drawing.Size(1, 0)
        Me.BtnBrowse.ShowFocusRect = False
        Me.BtnBrowse.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'lblExecute
        '
        resources.ApplyResources(Me.lblExecute, "lblExecute")
        Me.lblExecute.Name = "lblExecute"
        Me.lblExecute.TabStop = True
        '
        'picIcon
        '
        Me.picIcon.BackColor = System.Drawing.SystemColors.Control
        Me.picIcon.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.picIcon, "picIcon")
        Me.picIcon.Name = "picIcon"
        Me.picIcon.TabStop = False
        '
        'RbtFolder
        '
        resources.ApplyResources(Me.RbtFolder, "RbtFolder")
        Me.RbtFolder.Name = "RbtFolder"
        Me.RbtFolder.UseVisualStyleBackColor = True
        '
        'RbtLink
        '
        resources.ApplyResources(Me.RbtLink, "RbtLink")
        Me.RbtLink.Name = "RbtLink"
        Me.RbtLink.UseVisualStyleBackColor = True
        '
        'RbtFile
        '
        resources.ApplyResources(Me.RbtFile, "RbtFile")
        Me.RbtFile.Checked = True
        Me.RbtFile.Name = "RbtFile"
        Me.RbtFile.TabStop = True
        Me.RbtFile.UseVisualStyleBackColor = True
        '
        'txtFile
        '
        resources.ApplyResources(Me.txtFile, "txtFile")
        resources.ApplyResources(Appearance1, "Appearance1")
        Me.txtFile.Appearance = Appearance1
        Me.txtFile.Name = "txtFile"
        Me.txtFile.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.pnlClose)
        Me.pnlButtons.Controls.Add(Me.pnlDelete)
        Me.pnlButtons.Controls.Add(Me.pnlOK)
        resources.ApplyResources(Me.pnlButtons, "pnlButtons")
        Me.pnlButtons.Name = "pnlButtons"
        '
        'pnlClose
        '
        Me.pnlClose.Controls.Add(Me.btnHelp)
        Me.pnlClose.Controls.Add(Me.btnClose)
        resources.ApplyResources(Me.pnlClose, "pnlClose")
        Me.pnlClose.Name = "pnlClose"
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Appearance3.Image = CType(resources.GetObject("Appearance3.Image"), Object)
        Me.btnHelp.Appearance = Appearance3
        Me.btnHelp.HelpDirectory = "C:\Users\jdoe.CYNODOR\AppData\Local\Microsoft\VisualStudio\12.0\ProjectAssemblies\y" & _
    "thrslvh01\Help"
        Me.btnHelp.HelpFileName = "CynoDor_Modul"
        Me.btnHelp.ImageTransparentColor = System.Drawing.Color.White
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Padding = New System.Drawing.Size(1, 0)
        Me.btnHelp.ShowFocusRect = False
        Me.btnHelp.TopicID = CType(99002, UInteger)
        Me.btnHelp.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        Me.btnHelp.Version = 0
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Name = "btnClose"
        Me.btnClose.ShowFocusRect = False
        Me.btnClose.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'pnlDelete
        '
        Me.pnlDelete.Controls.Add(Me.btnDelete)
        resources.ApplyResources(Me.pnlDelete, "pnlDelete")
        Me.pnlDelete.Name = "pnlDelete"
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.ShowFocusRect = False
        Me.btnDelete.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'pnlOK
        '
        Me.pnlOK.Controls.Add(Me.btnOK)
        resources.ApplyResources(Me.pnlOK, "pnlOK")
        Me.pnlOK.Name = "pnlOK"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        Me.btnOK.ShowFocusRect = False
        Me.btnOK.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'OpenFileDialog1
        '
        resources.ApplyResources(Me.OpenFileDialog1, "OpenFileDialog1")
        '
        'DocumentDLG
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.pnlScroll)
        Me.Controls.Add(Me.pnlButtons)
        Me.Name = "DocumentDLG"
        Me.pnlScroll.ResumeLayout(False)
        Me.PnlPreview.ResumeLayout(False)
        CType(Me.picBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.pnlClose.ResumeLayout(False)
        Me.pnlDelete.ResumeLayout(False)
        Me.pnlOK.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Public WithEvents RbtFolder As System.Windows.Forms.RadioButton
    Public WithEvents RbtFile As System.Windows.Forms.RadioButton
    Public WithEvents FolderBrowserDlg As System.Windows.Forms.FolderBrowserDialog
    Public WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Public WithEvents RbtLink As System.Windows.Forms.RadioButton
    Public WithEvents BtnBrowse As CynoDor.Win.Controls.PictureButton
    Public WithEvents PnlPreview As System.Windows.Forms.Panel
End Class
End Namespace
