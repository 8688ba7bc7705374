Namespace Win.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KarteiButtons
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(KarteiButtons))
        Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Historie zeigen", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Export nach Excel", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Erster Datensatz", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Vorheriger Datensatz", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Nächster Datensatz", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Letzter Datensatz", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Karteikarte drucken", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo9 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Report", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo10 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Tabellen zeigen", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo11 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Karte vergrößern", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo12 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Selektion zeigen", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo13 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Karte verkleinern", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Hilfe", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Me.pnlFooter2 = New System.Windows.Forms.Panel()
        Me.btnHistory = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.btnExcel = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.pnlNavBar = New System.Windows.Forms.Panel()
        Me.lblDataCount = New System.Windows.Forms.Label()
        Me.txtDataPosition = New System.Windows.Forms.TextBox()
        Me.btnNavFirst = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.btnNavPrev = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.btnNavNext = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.btnNavLast = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.linFooter2 = New System.Windows.Forms.GroupBox()
        Me.btnPrint = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.btnReport = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.btnTables = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.btnShowPlus = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.btnShow = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.btnShowMinus = New CynoDor.Win.Controls.PictureButton(Me.components)
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.linFooter = New System.Windows.Forms.GroupBox()
        Me.btnHelp = New CynoDor.Win.Controls.HelpButton(Me.components)
        Me.btnClose = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnDelete = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnApply = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnOK = New CynoDor.Win.Controls.Button(Me.components)
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.pnlFooter2.SuspendLayout()
        Me.pnlNavBar.SuspendLayout()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFooter2
        '
        Me.pnlFooter2.Controls.Add(Me.btnHistory)
        Me.pnlFooter2.Controls.Add(Me.btnExcel)
        Me.pnlFooter2.Controls.Add(Me.pnlNavBar)
        Me.pnlFooter2.Controls.Add(Me.linFooter2)
        Me.pnlFooter2.Controls.Add(Me.btnPrint)
        Me.pnlFooter2.Controls.Add(Me.btnReport)
        Me.pnlFooter2.Controls.Add(Me.btnTables)
        Me.pnlFooter2.Controls.Add(Me.btnShowPlus)
        Me.pnlFooter2.Controls.Add(Me.btnShow)
        Me.pnlFooter2.Controls.Add(Me.btnShowMinus)
        resources.ApplyResources(Me.pnlFooter2, "pnlFooter2")
        Me.pnlFooter2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlFooter2.Name = "pnlFooter2"
        '
        'btnHistory
        '
        resources.ApplyResources(Me.btnHistory, "btnHistory")
        Appearance31.Image = CType(CType(23, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnHistory.Appearance = Appearance31
        Me.btnHistory.ImageTransparentColor = System.Drawing.Color.White
        Me.btnHistory.Name = "btnHistory"
        Me.btnHistory.Padding = New System.Drawing.Size(1, 0)
        Me.btnHistory.ShowFocusRect = False
        Me.btnHistory.StandardImage = CType(23, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo2, "UltraToolTipInfo2")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnHistory, UltraToolTipInfo2)
        Me.btnHistory.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnExcel
        '
        resources.ApplyResources(Me.btnExcel, "btnExcel")
        Appearance19.Image = CType(CType(21, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnExcel.Appearance = Appearance19
        Me.btnExcel.ImageTransparentColor = System.Drawing.Color.White
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Padding = New System.Drawing.Size(1, 0)
        Me.btnExcel.ShowFocusRect = False
        Me.btnExcel.StandardImage = CType(21, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo3, "UltraToolTipInfo3")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnExcel, UltraToolTipInfo3)
        Me.btnExcel.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'pnlNavBar
        '
        Me.pnlNavBar.Controls.Add(Me.lblDataCount)
        Me.pnlNavBar.Controls.Add(Me.txtDataPosition)
        Me.pnlNavBar.Controls.Add(Me.btnNavFirst)
        Me.pnlNavBar.Controls.Add(Me.btnNavPrev)
        Me.pnlNavBar.Controls.Add(Me.btnNavNext)
        Me.pnlNavBar.Controls.Add(Me.btnNavLast)
        resources.ApplyResources(Me.pnlNavBar, "pnlNavBar")
        Me.pnlNavBar.Name = "pnlNavBar"
        '
        'lblDataCount
        '
        resources.ApplyResources(Me.lblDataCount, "lblDataCount")
        Me.lblDataCount.BackColor = System.Drawing.Color.White
        Me.lblDataCount.Name = "lblDataCount"
        '
        'txtDataPosition
        '
        resources.ApplyResources(Me.txtDataPosition, "txtDataPosition")
        Me.txtDataPosition.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDataPosition.Name = "txtDataPosition"
        Me.txtDataPosition.TabStop = False
        '
        'btnNavFirst
        '
        resources.ApplyResources(Me.btnNavFirst, "btnNavFirst")
        Appearance26.Image = CType(CType(16, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnNavFirst.Appearance = Appearance26
        Me.btnNavFirst.ImageTransparentColor = System.Drawing.Color.White
        Me.btnNavFirst.Name = "btnNavFirst"
        Me.btnNavFirst.Padding = New System.Drawing.Size(1, 0)
        Me.btnNavFirst.ShowFocusRect = False
        Me.btnNavFirst.StandardImage = CType(16, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo4, "UltraToolTipInfo4")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnNavFirst, UltraToolTipInfo4)
        Me.btnNavFirst.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnNavPrev
        '
        resources.ApplyResources(Me.btnNavPrev, "btnNavPrev")
        Appearance13.Image = CType(CType(17, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Appearance13.ImageHAlign = Infragistics.Win.HAlign.Center
        Me.btnNavPrev.Appearance = Appearance13
        Me.btnNavPrev.ImageTransparentColor = System.Drawing.Color.White
        Me.btnNavPrev.Name = "btnNavPrev"
        Me.btnNavPrev.Padding = New System.Drawing.Size(1, 0)
        Me.btnNavPrev.ShowFocusRect = False
        Me.btnNavPrev.StandardImage = CType(17, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo5, "UltraToolTipInfo5")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnNavPrev, UltraToolTipInfo5)
        Me.btnNavPrev.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnNavNext
        '
        resources.ApplyResources(Me.btnNavNext, "btnNavNext")
        Appearance8.Image = CType(CType(18, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Appearance8.ImageHAlign = Infragistics.Win.HAlign.Center
        Me.btnNavNext.Appearance = Appearance8
        Me.btnNavNext.ImageTransparentColor = System.Drawing.Color.White
        Me.btnNavNext.Name = "btnNavNext"
        Me.btnNavNext.Padding = New System.Drawing.Size(1, 0)
        Me.btnNavNext.ShowFocusRect = False
        Me.btnNavNext.StandardImage = CType(18, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo6, "UltraToolTipInfo6")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnNavNext, UltraToolTipInfo6)
        Me.btnNavNext.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnNavLast
        '
        resources.ApplyResources(Me.btnNavLast, "btnNavLast")
        Appearance17.Image = CType(CType(19, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnNavLast.Appearance = Appearance17
        Me.btnNavLast.ImageTransparentColor = System.Drawing.Color.White
        Me.btnNavLast.Name = "btnNavLast"
        Me.btnNavLast.Padding = New System.Drawing.Size(1, 0)
        Me.btnNavLast.ShowFocusRect = False
        Me.btnNavLast.StandardImage = CType(19, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo7, "UltraToolTipInfo7")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnNavLast, UltraToolTipInfo7)
        Me.btnNavLast.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'linFooter2
        '
        resources.ApplyResources(Me.linFooter2, "linFooter2")
        Me.linFooter2.Name = "linFooter2"
        Me.linFooter2.TabStop = False
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Appearance9.Image = CType(CType(8, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnPrint.Appearance = Appearance9
        Me.btnPrint.ImageTransparentColor = System.Drawing.Color.White
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Padding = New System.Drawing.Size(1, 0)
        Me.btnPrint.ShowFocusRect = False
        Me.btnPrint.StandardImage = CType(8, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo8, "UltraToolTipInfo8")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnPrint, UltraToolTipInfo8)
        Me.btnPrint.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnReport
        '
        resources.ApplyResources(Me.btnReport, "btnReport")
        Appearance4.Image = CType(CType(9, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnReport.Appearance = Appearance4
        Me.btnReport.ImageTransparentColor = System.Drawing.Color.White
        Me.btnReport.Name = "btnReport"
        Me.btnReport.Padding = New System.Drawing.Size(1, 0)
        Me.btnReport.ShowFocusRect = False
        Me.btnReport.StandardImage = CType(9, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo9, "UltraToolTipInfo9")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnReport, UltraToolTipInfo9)
        Me.btnReport.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnTables
        '
        resources.ApplyResources(Me.btnTables, "btnTables")
        Appearance25.Image = CType(CType(11, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnTables.Appearance = Appearance25
        Me.btnTables.ImageTransparentColor = System.Drawing.Color.White
        Me.btnTables.Name = "btnTables"
        Me.btnTables.Padding = New System.Drawing.Size(1, 0)
        Me.btnTables.ShowFocusRect = False
        Me.btnTables.StandardImage = CType(11, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo10, "UltraToolTipInfo10")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnTables, UltraToolTipInfo10)
        Me.btnTables.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnShowPlus
        '
        resources.ApplyResources(Me.btnShowPlus, "btnShowPlus")
        Appearance21.Image = CType(CType(13, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnShowPlus.Appearance = Appearance21
        Me.btnShowPlus.ImageTransparentColor = System.Drawing.Color.White
        Me.btnShowPlus.Name = "btnShowPlus"
        Me.btnShowPlus.Padding = New System.Drawing.Size(1, 0)
        Me.btnShowPlus.ShowFocusRect = False
        Me.btnShowPlus.StandardImage = CType(13, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo11, "UltraToolTipInfo11")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnShowPlus, UltraToolTipInfo11)
        Me.btnShowPlus.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnShow
        '
        resources.ApplyResources(Me.btnShow, "btnShow")
        Appearance23.Image = CType(CType(15, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnShow.Appearance = Appearance23
        Me.btnShow.ImageTransparentColor = System.Drawing.Color.White
        Me.btnShow.Name = "btnShow"
        Me.btnShow.Padding = New System.Drawing.Size(1, 0)
        Me.btnShow.ShowFocusRect = False
        Me.btnShow.StandardImage = CType(15, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo12, "UltraToolTipInfo12")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnShow, UltraToolTipInfo12)
        Me.btnShow.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnShowMinus
        '
        resources.ApplyResources(Me.btnShowMinus, "btnShowMinus")
        Appearance24.Image = CType(CType(14, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnShowMinus.Appearance = Appearance24
        Me.btnShowMinus.ImageTransparentColor = System.Drawing.Color.White
        Me.btnShowMinus.Name = "btnShowMinus"
        Me.btnShowMinus.Padding = New System.Drawing.Size(1, 0)
        Me.btnShowMinus.ShowFocusRect = False
        Me.btnShowMinus.StandardImage = CType(14, CynoDor.Win.Controls.PictureButton.PicIndex)
        resources.ApplyResources(UltraToolTipInfo13, "UltraToolTipInfo13")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnShowMinus, UltraToolTipInfo13)
        Me.btnShowMinus.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'pnlFooter
        '
        Me.pnlFooter.Controls.Add(Me.linFooter)
        Me.pnlFooter.Controls.Add(Me.btnHelp)
        Me.pnlFooter.Controls.Add(Me.btnClose)
        Me.pnlFooter.Controls.Add(Me.btnDelete)
        Me.pnlFooter.Controls.Add(Me.btnApply)
        Me.pnlFooter.Controls.Add(Me.btnOK)
        resources.ApplyResources(Me.pnlFooter, "pnlFooter")
        Me.pnlFooter.Name = "pnlFooter"
        '
        'linFooter
        '
        resources.ApplyResources(Me.linFooter, "linFooter")
        Me.linFooter.Name = "linFooter"
        Me.linFooter.TabStop = False
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Appearance3.Image = CType(CType(6, CynoDor.Win.Controls.PictureButton.PicIndex), Object)
        Me.btnHelp.Appearance = Appearance3
        Me.btnHelp.HelpDirectory = "C:\Users\user1\AppData\Local\Microsoft\VisualStudio\11.0\ProjectAssemblies\zk3stbve0" & _
    "1"
        Me.btnHelp.HelpFileName = Nothing
        Me.btnHelp.ImageTransparentColor = System.Drawing.Color.White
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Padding = New System.Drawing.Size(1, 0)
        Me.btnHelp.ShowFocusRect = False
        Me.btnHelp.StandardImage = CType(6, CynoDor.Win.Controls.PictureButton.PicIndex)
        Me.btnHelp.TopicID = 0
        resources.ApplyResources(UltraToolTipInfo1, "UltraToolTipInfo1")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnHelp, UltraToolTipInfo1)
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
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.ShowFocusRect = False
        Me.btnDelete.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.Name = "btnApply"
        Me.btnApply.ShowFocusRect = False
        Me.btnApply.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        Me.btnOK.ShowFocusRect = False
        Me.btnOK.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'UltraToolTipManager1
        '
        Me.UltraToolTipManager1.ContainingControl = Me
        '
        'KarteiButtons
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlFooter2)
        Me.Controls.Add(Me.pnlFooter)
        Me.Name = "KarteiButtons"
        Me.pnlFooter2.ResumeLayout(False)
        Me.pnlNavBar.ResumeLayout(False)
        Me.pnlNavBar.PerformLayout()
        Me.pnlFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlFooter2 As System.Windows.Forms.Panel
    Friend WithEvents btnExcel As CynoDor.Win.Controls.PictureButton
    Friend WithEvents pnlNavBar As System.Windows.Forms.Panel
    Friend WithEvents lblDataCount As System.Windows.Forms.Label
    Friend WithEvents txtDataPosition As System.Windows.Forms.TextBox
    Friend WithEvents btnNavFirst As CynoDor.Win.Controls.PictureButton
    Friend WithEvents btnNavPrev As CynoDor.Win.Controls.PictureButton
    Friend WithEvents btnNavNext As CynoDor.Win.Controls.PictureButton
    Friend WithEvents btnNavLast As CynoDor.Win.Controls.PictureButton
    Friend WithEvents linFooter2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnPrint As CynoDor.Win.Controls.PictureButton
    Friend WithEvents btnReport As CynoDor.Win.Controls.PictureButton
    Friend WithEvents btnTables As CynoDor.Win.Controls.PictureButton
    Friend WithEvents btnShowPlus As CynoDor.Win.Controls.PictureButton
    Friend WithEvents btnShow As CynoDor.Win.Controls.PictureButton
    Friend WithEvents btnShowMinus As CynoDor.Win.Controls.PictureButton
    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents linFooter As System.Windows.Forms.GroupBox
    Friend WithEvents btnHelp As CynoDor.Win.Controls.HelpButton
    Friend WithEvents btnClose As CynoDor.Win.Controls.Button
    Friend WithEvents btnDelete As CynoDor.Win.Controls.Button
    Friend WithEvents btnApply As CynoDor.Win.Controls.Button
    Friend WithEvents btnOK As CynoDor.Win.Controls.Button
    Friend WithEvents btnHistory As CynoDor.Win.Controls.PictureButton
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
End Class
End Namespace
