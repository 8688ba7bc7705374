Namespace Win.Controls

Partial Class EditBox
    Inherits BaseLabeled

    'UserControl überschreibt den Löschvorgang zum Bereinigen der Komponentenliste.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'EditBox
        '
        Me.Name = "EditBox"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

End Namespace
