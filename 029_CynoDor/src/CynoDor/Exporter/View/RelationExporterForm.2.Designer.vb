Namespace CynoDor.Exporter.View
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RelationExporterForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RelationExporterForm))
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Me.cntClose = New System.Windows.Forms.Button()
        Me.cntRelations = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.cntExportXlsx = New System.Windows.Forms.Button()
        CType(Me.cntRelations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cntClose
        '
        resources.ApplyResources(Me.cntClose, "cntClose")
        Me.cntClose.Name = "cntClose"
        Me.cntClose.UseVisualStyleBackColor = True
        '
        'cntRelations
        '
        Me.cntRelations.HideSelection = False
        resources.ApplyResources(Me.cntRelations, "cntRelations")
        Me.cntRelations.Name = "cntRelations"
        Override1.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Single
        Me.cntRelations.Override = Override1
        Me.cntRelations.SettingsKey = "RelationExporterForm.cntRelations"
        '
        'cntExportXlsx
        '
        Me.cntExportXlsx.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cntExportXlsx, "cntExportXlsx")
        Me.cntExportXlsx.Name = "cntExportXlsx"
        Me.cntExportXlsx.UseVisualStyleBackColor = True
        '
        'RelationExporterForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cntExportXlsx)
        Me.Controls.Add(Me.cntRelations)
        Me.Controls.Add(Me.cntClose)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RelationExporterForm"
        CType(Me.cntRelations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cntClose As Button
    Private WithEvents cntRelations As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents cntExportXlsx As Button
End Class
End Namespace
