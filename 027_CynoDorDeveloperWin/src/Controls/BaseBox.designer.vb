Namespace Win.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseBox
    Inherits CynoDor.Developer.Win.Controls.BaseLabeled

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
        Me.grid = New CynoDor.Win.Controls.BaseGrid()
        Me.SuspendLayout()
        '
        'grid
        '
        Me.grid.DataSource = Nothing
        Me.grid.Location = New System.Drawing.Point(50, 34)
        Me.grid.Name = "grid"
        Me.grid.Size = New System.Drawing.Size(187, 66)
        Me.grid.TabIndex = 8
        Me.Controls.Add(Me.grid)
        '
        'BaseBox
        '
        Me.Name = "BaseBox"
        Me.Controls.SetChildIndex(Me.grid, 0)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grid As CynoDor.Win.Controls.BaseGrid

End Class
End Namespace
