Namespace CynoDor.Exporter.View
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RelationExporterForm
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RelationExporterForm))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.RelationImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.UltraTree1 = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.CheckedlistBox1 = New System.Windows.Forms.CheckedListBox()
        Me.tableLayoutRelations = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelRelations = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tableLayoutRelations.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Image = Global.My.Resources.Resources.XLSX
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Button1.Location = New System.Drawing.Point(509, 209)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(142, 61)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Auswahl nach Excel exportieren"
        Me.Button1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button1.UseVisualStyleBackColor = True
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.SelectedPath = "C:\Daten\Projekte\Testdaten\"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "geProUserWICON.ICO")
        Me.ImageList1.Images.SetKeyName(1, "geProGroupWID.ico")
        '
        'RelationImageList
        '
        Me.RelationImageList.ImageStream = CType(resources.GetObject("RelationImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.RelationImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.RelationImageList.Images.SetKeyName(0, "TAB")
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Controls.Add(Me.UltraTree1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckedlistBox1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.tableLayoutRelations, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelRelations, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Button1, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBox1, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 99.84245!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 71.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 83.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(654, 294)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'UltraTree1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.UltraTree1, 2)
        Me.UltraTree1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraTree1.Location = New System.Drawing.Point(3, 3)
        Me.UltraTree1.Name = "UltraTree1"
        Me.UltraTree1.Size = New System.Drawing.Size(359, 129)
        Me.UltraTree1.TabIndex = 5
        '
        'CheckedlistBox1
        '
        Me.CheckedlistBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckedlistBox1.Location = New System.Drawing.Point(3, 138)
        Me.CheckedlistBox1.Name = "CheckedlistBox1"
        Me.CheckedlistBox1.Size = New System.Drawing.Size(359, 65)
        Me.CheckedlistBox1.TabIndex = 6
        '
        'tableLayoutRelations
        '
        Me.tableLayoutRelations.ColumnCount = 1
        Me.tableLayoutRelations.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tableLayoutRelations.Controls.Add(Me.LabelRelations, 0, 0)
        Me.tableLayoutRelations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tableLayoutRelations.Location = New System.Drawing.Point(368, 3)
        Me.tableLayoutRelations.Name = "tableLayoutRelations"
        Me.tableLayoutRelations.RowCount = 2
        Me.tableLayoutRelations.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 22.07358!))
        Me.tableLayoutRelations.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 77.92642!))
        Me.tableLayoutRelations.Size = New System.Drawing.Size(283, 129)
        Me.tableLayoutRelations.TabIndex = 7
        '
        'LabelRelations
        '
        Me.LabelRelations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelRelations.Location = New System.Drawing.Point(3, 0)
        Me.LabelRelations.Name = "LabelRelations"
        Me.LabelRelations.Size = New System.Drawing.Size(64, 22)
        Me.LabelRelations.TabIndex = 13
        Me.LabelRelations.Text = "Relationen"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(3, 209)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(500, 61)
        Me.CheckBox1.TabIndex = 9
        Me.CheckBox1.Text = "nur Relationen mit selektierbaren Inhalt zeigen"
        Me.CheckBox1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'RelationExporterForm
        '
        Me.ClientSize = New System.Drawing.Size(654, 294)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "RelationExporterForm"
        Me.Text = "RelationExporterForm"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tableLayoutRelations.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Button1 As Button
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents RelationImageList As ImageList
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents UltraTree1 As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents CheckedlistBox1 As CheckedListBox
    Friend WithEvents tableLayoutRelations As TableLayoutPanel
    Friend WithEvents LabelRelations As Label
    Friend WithEvents CheckBox1 As CheckBox
End Class
End Namespace
