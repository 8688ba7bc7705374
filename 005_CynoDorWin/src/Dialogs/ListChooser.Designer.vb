Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListChooser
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ListChooser))
    Dim Appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance38 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance39 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Me.lstWahl = New System.Windows.Forms.ListBox()
    Me.lstRest = New System.Windows.Forms.ListBox()
    Me.lblAllElements = New System.Windows.Forms.Label()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.lblSelectetElements = New System.Windows.Forms.Label()
    Me.btnHelp = New CynoDor.Win.Controls.HelpButton(Me.components)
    Me.btnInAuswahl = New CynoDor.Win.Controls.PictureButton(Me.components)
    Me.btnAusWahl = New CynoDor.Win.Controls.PictureButton(Me.components)
    Me.OK_Button = New CynoDor.Win.Controls.Button(Me.components)
    Me.Cancel_Button = New CynoDor.Win.Controls.Button(Me.components)
    Me.SuspendLayout()
    '
    'lstWahl
    '
    resources.ApplyResources(Me.lstWahl, "lstWahl")
    Me.lstWahl.FormattingEnabled = True
    Me.lstWahl.Name = "lstWahl"
    Me.lstWahl.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
    '
    'lstRest
    '
    resources.ApplyResources(Me.lstRest, "lstRest")
    Me.lstRest.FormattingEnabled = True
    Me.lstRest.Name = "lstRest"
    Me.lstRest.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
    '
    'lblAllElements
    '
    resources.ApplyResources(Me.lblAllElements, "lblAllElements")
    Me.lblAllElements.Name = "lblAllElements"
    '
    'Label1
    '
    resources.ApplyResources(Me.Label1, "Label1")
    Me.Label1.Name = "Label1"
    '
    'lblSelectetElements
    '
    resources.ApplyResources(Me.lblSelectetElements, "lblSelectetElements")
    Me.lblSelectetElements.Name = "lblSelectetElements"
    '
    'btnHelp
    '
    resources.ApplyResources(Me.btnHelp, "btnHelp")
    Appearance32.Image = CType(CynoDor.Win.Controls.PictureButton.PicIndex.Help, Object)
    Me.btnHelp.Appearance = Appearance32
    Me.btnHelp.ImageTransparentColor = System.Drawing.Color.White
    Me.btnHelp.Name = "btnHelp"
    Me.btnHelp.Padding = New System.Drawing.Size(1, 0)
    Me.btnHelp.ShowFocusRect = False
    Me.btnHelp.StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.Help
    Me.btnHelp.TopicID = 0
    Me.btnHelp.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
    '
    'btnInAuswahl
    '
    Appearance38.Image = CType(CynoDor.Win.Controls.PictureButton.PicIndex.GotoNext, Object)
    Me.btnInAuswahl.Appearance = Appearance38
    Me.btnInAuswahl.ImageTransparentColor = System.Drawing.Color.White
    resources.ApplyResources(Me.btnInAuswahl, "btnInAuswahl")
    Me.btnInAuswahl.Name = "btnInAuswahl"
    Me.btnInAuswahl.Padding = New System.Drawing.Size(1, 0)
    Me.btnInAuswahl.ShowFocusRect = False
    Me.btnInAuswahl.StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.GotoNext
    Me.btnInAuswahl.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
    '
    'btnAusWahl
    '
    Appearance39.Image = CType(CynoDor.Win.Controls.PictureButton.PicIndex.GotoPrev, Object)
    Me.btnAusWahl.Appearance = Appearance39
    Me.btnAusWahl.ImageTransparentColor = System.Drawing.Color.White
    resources.ApplyResources(Me.btnAusWahl, "btnAusWahl")
    Me.btnAusWahl.Name = "btnAusWahl"
    Me.btnAusWahl.Padding = New System.Drawing.Size(1, 0)
    Me.btnAusWahl.ShowFocusRect = False
    Me.btnAusWahl.StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.GotoPrev
    Me.btnAusWahl.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
    '
    'OK_Button
    '
    resources.ApplyResources(Me.OK_Button, "OK_Button")
    Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.ShowFocusRect = False
    Me.OK_Button.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
    '
    'Cancel_Button
    '
    resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.ShowFocusRect = False
    Me.Cancel_Button.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
    '
    'ListChooser
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.btnHelp)
    Me.Controls.Add(Me.lblSelectetElements)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.lblAllElements)
    Me.Controls.Add(Me.btnInAuswahl)
    Me.Controls.Add(Me.lstRest)
    Me.Controls.Add(Me.lstWahl)
    Me.Controls.Add(Me.btnAusWahl)
    Me.Controls.Add(Me.OK_Button)
    Me.Controls.Add(Me.Cancel_Button)
    Me.Name = "ListChooser"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents OK_Button As CynoDor.Win.Controls.Button
  Friend WithEvents Cancel_Button As CynoDor.Win.Controls.Button
  Friend WithEvents lstWahl As System.Windows.Forms.ListBox
  Friend WithEvents lstRest As System.Windows.Forms.ListBox
  Friend WithEvents btnAusWahl As CynoDor.Win.Controls.PictureButton
  Friend WithEvents btnInAuswahl As CynoDor.Win.Controls.PictureButton
  Friend WithEvents lblAllElements As System.Windows.Forms.Label
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents lblSelectetElements As System.Windows.Forms.Label
  Friend WithEvents btnHelp As CynoDor.Win.Controls.HelpButton

End Class
End Namespace
