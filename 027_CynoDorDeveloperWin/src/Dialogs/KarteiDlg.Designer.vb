Imports CynoDor.Developer.Win.Controls
Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KarteiDlg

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
        ApplicationInfoDev.GetInfo.Debug.Write("BEGIN", "KarteiDLG InitializeComponent")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(KarteiDlg))
        Me.KarteiContainer = New CynoDor.Developer.Win.Controls.KarteiContainer()
        Me.SuspendLayout()
        '
        'KarteiContainer1
        '
        Me.KarteiContainer.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.KarteiContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KarteiContainer.Location = New System.Drawing.Point(0, 0)
        Me.KarteiContainer.MinimumSize = New System.Drawing.Size(350, 150)
        Me.KarteiContainer.Name = "KarteiContainer1"
        Me.KarteiContainer.Size = New System.Drawing.Size(364, 206)
        Me.KarteiContainer.TabIndex = 0
        '
        'KarteiDLG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(364, 206)
        Me.Controls.Add(Me.KarteiContainer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "KarteiDLG"
        Me.Text = "KarteiDLG"
        Me.ResumeLayout(False)
        ApplicationInfoDev.GetInfo.Debug.Write("END", "KarteiDLG InitializeComponent")

    End Sub

    Friend WithEvents KarteiContainer As CynoDor.Developer.Win.Controls.KarteiContainer
End Class
End Namespace
