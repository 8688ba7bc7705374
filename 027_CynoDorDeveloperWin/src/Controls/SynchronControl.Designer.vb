Imports CynoDor.Win.Controls

Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SynchronControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SynchronControl))
        Me.BaseGrid = New CynoDor.Win.Controls.BaseGrid()
        Me.SuspendLayout()
        '
        'BaseGrid1
        '
        Me.BaseGrid.DataSource = Nothing
        Me.BaseGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BaseGrid.EditableCols = CType(resources.GetObject("BaseGrid1.EdittableCols"), System.Collections.Generic.List(Of String))
        Me.BaseGrid.HiddenColName = Nothing
        Me.BaseGrid.Location = New System.Drawing.Point(0, 0)
        Me.BaseGrid.Name = "BaseGrid1"
        Me.BaseGrid.Size = New System.Drawing.Size(400, 241)
        Me.BaseGrid.TabIndex = 0
        '
        'SynchronControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.BaseGrid)
        Me.Name = "SynchronControl"
        Me.Size = New System.Drawing.Size(400, 241)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BaseGrid As BaseGrid
End Class
End Namespace
