Namespace Win.Dialogs
Partial Class CurrentOrAllSelectorDLG
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents rdo1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdo2 As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As CynoDor.Win.Controls.Button
    Friend WithEvents btnCancel As CynoDor.Win.Controls.Button

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rdo1 = New System.Windows.Forms.RadioButton()
        Me.rdo2 = New System.Windows.Forms.RadioButton()
        Me.btnOK = New CynoDor.Win.Controls.Button()
        Me.btnCancel = New CynoDor.Win.Controls.Button()
        Me.SuspendLayout()
        '
        'rdo1
        '
        Me.rdo1.Checked = True
        Me.rdo1.Location = New System.Drawing.Point(8, 8)
        Me.rdo1.Name = "rdo1"
        Me.rdo1.Size = New System.Drawing.Size(136, 16)
        Me.rdo1.TabIndex = 1
        Me.rdo1.TabStop = True
        Me.rdo1.Text = "aktuelle Karteikarte"
        '
        'rdo2
        '
        Me.rdo2.Location = New System.Drawing.Point(8, 24)
        Me.rdo2.Name = "rdo2"
        Me.rdo2.Size = New System.Drawing.Size(168, 24)
        Me.rdo2.TabIndex = 2
        Me.rdo2.Text = "gesamte ausgewählte Daten"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(8, 48)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.ShowFocusRect = False
        Me.btnOK.Size = New System.Drawing.Size(74, 24)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(88, 48)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.ShowFocusRect = False
        Me.btnCancel.Size = New System.Drawing.Size(74, 24)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Abbrechen"
        '
        'CurrentOrAllSelectorDLG
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(170, 80)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rdo2)
        Me.Controls.Add(Me.rdo1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CurrentOrAllSelectorDLG"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "CurrentOrAllSelectorDLG"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
