Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiEditorBox
    Inherits CynoDor.Developer.Win.Controls.BaseBox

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
        Me.tabCtl = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        CType(Me.tabCtl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabCtl.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabCtl
        '
        Me.tabCtl.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.tabCtl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabCtl.Location = New System.Drawing.Point(0, 0)
        Me.tabCtl.Name = "tabCtl"
        Me.tabCtl.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.tabCtl.Size = New System.Drawing.Size(304, 120)
        Me.tabCtl.TabIndex = 8
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(1, 20)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(300, 97)
        '
        'MultiEditorBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tabCtl)
        Me.Name = "MultiEditorBox"
        Me.Controls.SetChildIndex(Me.tabCtl, 0)
        CType(Me.tabCtl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabCtl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabCtl As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
End Class
End Namespace
