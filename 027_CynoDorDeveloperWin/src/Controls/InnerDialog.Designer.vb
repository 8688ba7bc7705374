Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InnerDialog
    Inherits BaseControl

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
        Me.KarteiControlContainer1 = New CynoDor.Developer.Win.Controls.KarteiControlContainer()
        Me.SuspendLayout()
        '
        'KarteiControlContainer1
        '
        Me.KarteiControlContainer1.AutoScroll = True
        Me.KarteiControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KarteiControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.KarteiControlContainer1.Name = "KarteiControlContainer1"
        Me.KarteiControlContainer1.TabIndex = 0
        '
        'InnerDialog
        '
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.KarteiControlContainer1)
        Me.Name = "InnerDialog"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents KarteiControlContainer1 As CynoDor.Developer.Win.Controls.KarteiControlContainer
End Class
End Namespace
