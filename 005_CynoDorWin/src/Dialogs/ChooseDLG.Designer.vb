Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChooseDLG
    Inherits CynoDor.Win.Dialogs.BaseDLG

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

    Public WithEvents lblCaption As System.Windows.Forms.Label
    Public WithEvents lsbItems As System.Windows.Forms.ListBox
    Public WithEvents cmdCancel As CynoDor.Win.Controls.Button
    Public WithEvents cmdOK As CynoDor.Win.Controls.Button

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChooseDLG))
        Me.lsbItems = New System.Windows.Forms.ListBox()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.cmdCancel = New CynoDor.Win.Controls.Button()
        Me.cmdOK = New CynoDor.Win.Controls.Button()
        Me.SuspendLayout()
        '
        'lsbItems
        '
        resources.ApplyResources(Me.lsbItems, "lsbItems")
        Me.lsbItems.Name = "lsbItems"
        '
        'lblCaption
        '
        resources.ApplyResources(Me.lblCaption, "lblCaption")
        Me.lblCaption.Name = "lblCaption"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.ShowFocusRect = False
        Me.cmdCancel.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.ShowFocusRect = False
        Me.cmdOK.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
        '
        'ChooseDLG
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.lsbItems)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ChooseDLG"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
