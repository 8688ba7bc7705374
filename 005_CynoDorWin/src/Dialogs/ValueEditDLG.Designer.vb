Imports CynoDor.Win.Controls
Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ValueEditDLG
    Inherits BaseDLG

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ValueEditDLG))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.btnOk = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnCancel = New CynoDor.Win.Controls.Button(Me.components)
        Me.btnHelp = New CynoDor.Win.Controls.HelpButton(Me.components)
        Me.cmbValue = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.lblCaption = New System.Windows.Forms.Label
        Me.txtValue = New CynoDor.Win.Controls.TextBox(Me.components)
        CType(Me.cmbValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Name = "btnOk"
        Me.btnOk.ShowFocusRect = False
        Me.btnOk.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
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
        Appearance1.Image = CynoDor.Win.Controls.PictureButton.PicIndex.Help
        Me.btnHelp.Appearance = Appearance1
        Me.btnHelp.HelpFileName = Nothing
        Me.btnHelp.ImageTransparentColor = System.Drawing.Color.White
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Padding = New System.Drawing.Size(1, 0)
        Me.btnHelp.ShowFocusRect = False
        Me.btnHelp.StandardImage = CynoDor.Win.Controls.PictureButton.PicIndex.Help
        Me.btnHelp.TopicID = 0
        Me.btnHelp.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbValue
        '
        Me.cmbValue.AutoComplete = True
        resources.ApplyResources(Me.cmbValue, "cmbValue")
        Me.cmbValue.Name = "cmbValue"
        '
        'lblCaption
        '
        resources.ApplyResources(Me.lblCaption, "lblCaption")
        Me.lblCaption.Name = "lblCaption"
        '
        'txtValue
        '
        resources.ApplyResources(Appearance2, "Appearance2")
        Me.txtValue.Appearance = Appearance2
        resources.ApplyResources(Me.txtValue, "txtValue")
        Me.txtValue.Name = "txtValue"
        Me.txtValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        '
        'ValueEditDLG
        '
        Me.AcceptButton = Me.btnOk
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.cmbValue)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "ValueEditDLG"
        Me.ShowInTaskbar = False
        CType(Me.cmbValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOk As CynoDor.Win.Controls.Button
    Friend WithEvents btnCancel As CynoDor.Win.Controls.Button
    Public WithEvents btnHelp As CynoDor.Win.Controls.HelpButton
    Public WithEvents cmbValue As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Public WithEvents lblCaption As System.Windows.Forms.Label
    Public WithEvents txtValue As CynoDor.Win.Controls.TextBox
End Class
End Namespace
