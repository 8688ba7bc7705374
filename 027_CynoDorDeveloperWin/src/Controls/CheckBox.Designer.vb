Namespace Controls
Partial Class CheckBox
    Inherits BaseLabeled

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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Chk1 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.SuspendLayout()
        '
        'Chk1
        '
        Me.Chk1.BackColor = System.Drawing.Color.Transparent
        Me.Chk1.Location = New System.Drawing.Point(0, 0)
        Me.Chk1.Name = "chk1"
        Me.Chk1.Size = New System.Drawing.Size(16, 16)
        Me.Chk1.TabIndex = 1
        '
        'CheckBox
        '
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.Chk1)
        Me.Name = "CheckBox"
        Me.Controls.SetChildIndex(Me.Chk1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Chk1 As Infragistics.Win.UltraWinEditors.UltraCheckEditor

End Class
End Namespace
