Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DialogBox
    Inherits CynoDor.Developer.Win.Controls.BaseBox

    'Dispose überschreibt die Dispose-Methode der Basisklasse, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
        If pDisposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(pDisposing)
    End Sub

    Friend WithEvents DialogGrid As CynoDor.Win.Controls.BaseDialogGrid

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DialogGrid = New CynoDor.Win.Controls.BaseDialogGrid()
        Me.SuspendLayout()
        '
        'grid
        '
        Me.DialogGrid.DataSource = Nothing
        Me.DialogGrid.Location = New System.Drawing.Point(67, 60)
        Me.DialogGrid.Name = "grid"
        Me.DialogGrid.Size = New System.Drawing.Size(150, 150)
        Me.DialogGrid.TabIndex = 8
        '
        'DialogBox
        '
        Me.Controls.Add(Me.DialogGrid)
        Me.Name = "DialogBox"
        Me.Controls.SetChildIndex(Me.DialogGrid, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
