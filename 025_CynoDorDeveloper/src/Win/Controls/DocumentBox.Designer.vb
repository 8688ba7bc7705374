Namespace Win.Controls
Partial Class DocumentBox
    Inherits BaseBox

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
        If pDisposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(pDisposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DocumentGrid As BaseDocumentGrid
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DocumentGrid = New BaseDocumentGrid
        Me.SuspendLayout()
        '
        'grid
        '
        Me.DocumentGrid.DataSource = Nothing
        Me.DocumentGrid.Location = New System.Drawing.Point(111, 66)
        Me.DocumentGrid.Name = "grid"
        Me.DocumentGrid.Size = New System.Drawing.Size(150, 150)
        Me.DocumentGrid.TabIndex = 8
        '
        'DocumentBox
        '
        Me.Controls.Add(Me.DocumentGrid)
        Me.Name = "DocumentBox"
        Me.Controls.SetChildIndex(Me.DocumentGrid, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
