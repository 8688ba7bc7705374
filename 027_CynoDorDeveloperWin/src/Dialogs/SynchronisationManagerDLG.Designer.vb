Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SynchronisationManagerDLG
    Inherits CynoDor.Win.Dialogs.BaseDLG

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SynchronisationManagerDLG))
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Hilfe", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Me.btnSchliessen = New CynoDor.Win.Controls.Button(Me.components)
        Me.SynchronControl = New CynoDor.Developer.Win.Controls.SynchronControl()
        Me.btnImport = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnExport = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnHelp = New CynoDor.Win.Controls.HelpButton(Me.components)
        Me.btnProtokoll = New CynoDor.Win.Controls.Button(Me.components)
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.UltraToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.btnVerwerfen = New CynoDor.Win.Controls.Button(Me.components)
        Me.SuspendLayout()
        '
        'btnSchliessen
        '
        resources.ApplyResources(Me.btnSchliessen, "btnSchliessen")
        Me.btnSchliessen.Name = "btnSchliessen"
        Me.btnSchliessen.ShowFocusRect = False
        Me.btnSchliessen.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'SynchronControl
        '
        resources.ApplyResources(Me.SynchronControl, "SynchronControl1")
        Me.SynchronControl.Name = "SynchronControl1"
        '
        'btnImport
        '
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.Name = "btnImport"
        Me.btnImport.ShowFocusRect = False
        Me.btnImport.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnExport
        '
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.MinimumSize = New System.Drawing.Size(98, 21)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.ShowFocusRect = False
        Me.btnExport.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Appearance2.Image = CType(CynoDor.Win.Controls.PictureButton.PicIndex.Help, Object)
        Me.btnHelp.Appearance = Appearance2
        Me.btnHelp.HelpDirectory = ""
        Me.btnHelp.HelpFileName = Nothing
        Me.btnHelp.ImageTransparentColor = System.Drawing.Color.White
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Padding = New System.Drawing.Size(1, 0)
        Me.btnHelp.ShowFocusRect = False
        Me.btnHelp.StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.Help
        Me.btnHelp.TopicID = 20043
        resources.ApplyResources(UltraToolTipInfo1, "UltraToolTipInfo1")
        Me.UltraToolTipManager.SetUltraToolTip(Me.btnHelp, UltraToolTipInfo1)
        Me.btnHelp.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnProtokoll
        '
        resources.ApplyResources(Me.btnProtokoll, "btnProtokoll")
        Me.btnProtokoll.Name = "btnProtokoll"
        Me.btnProtokoll.ShowFocusRect = False
        Me.btnProtokoll.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'ProgressBar
        '
        resources.ApplyResources(Me.ProgressBar, "ProgressBar")
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.Name = "lblStatus"
        '
        'UltraToolTipManager
        '
        Me.UltraToolTipManager.ContainingControl = Me
        '
        'btnVerwerfen
        '
        resources.ApplyResources(Me.btnVerwerfen, "btnVerwerfen")
        Me.btnVerwerfen.Name = "btnVerwerfen"
        Me.btnVerwerfen.ShowFocusRect = False
        Me.btnVerwerfen.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'SynchronisationManagerDLG
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnVerwerfen)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.btnProtokoll)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.btnSchliessen)
        Me.Controls.Add(Me.SynchronControl)
        Me.MaximizeBox = True
        Me.Name = "SynchronisationManagerDLG"
        Me.ShowInTaskbar = True
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSchliessen As CynoDor.Win.Controls.Button
    Friend WithEvents SynchronControl As CynoDor.Developer.Win.Controls.SynchronControl
    Friend WithEvents btnImport As CynoDor.Win.Controls.Button
    Friend WithEvents btnExport As CynoDor.Win.Controls.Button
    Friend WithEvents btnHelp As CynoDor.Win.Controls.HelpButton
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents btnProtokoll As CynoDor.Win.Controls.Button
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents UltraToolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents btnVerwerfen As CynoDor.Win.Controls.Button
End Class
End Namespace
