Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DocumentBox
  Inherits BaseBox

#Region " Vom Komponenten-Designer generierter Code "

  'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  Protected Overrides Sub Dispose(ByVal pDisposing As Boolean)
    If pDisposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(pDisposing)
  End Sub

  'Wird vom Komponenten-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
  'Das Bearbeiten ist mit dem Komponenten-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  Friend WithEvents DocumentGrid As BaseDocumentGrid

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.DocumentGrid = New CynoDor.Developer.Win.Controls.BaseDocumentGrid
    Me.SuspendLayout()
    '
    'grid
    '
    Me.DocumentGrid.DataSource = Nothing
    Me.DocumentGrid.Location = New System.Drawing.Point(111, 66)
    Me.DocumentGrid.Name = "grid"
    Me.DocumentGrid.Size = New System.Drawing.Size(150, 150)
    Me.DocumentGrid.TabIndex = 8
    Me.Controls.Add(Me.DocumentGrid)
    '
    'DocumentBox
    '
    Me.Name = "DocumentBox"
    Me.Controls.SetChildIndex(Me.DocumentGrid, 0)
    Me.ResumeLayout(False)

  End Sub

#End Region

End Class
End Namespace
