' A Windows form that lets the user pick GIS tables and export them to Excel through
' RelationExporterFormController. On load, table names passed on the command line are exported at
' once and the form closes. Without such names, DisplayRelations fills a tree with group nodes and
' table nodes taken from the controller. Selecting table nodes enables the export button, and its
' click handler turns the selected nodes into Relation entries in RelationsToExport before calling
' Export2Excel. Errors in the constructor, on load and during export are shown through Message.
Imports CynoDor.Shared.Error
Imports System.Linq
Imports CynoDor.Exporter.Controllers
Imports CynoDor.Exporter.Model
Imports Infragistics.Win.UltraWinTree

Namespace CynoDor.Exporter.View

Public Class RelationExporterForm

    Private _myController As RelationExporterFormController
    ''' <summary>
    ''' The controller is created on first access, so every handler shares one instance and its
    ''' RelationsToExport list.
    ''' </summary>
    Public ReadOnly Property MyController As RelationExporterFormController
        Get
            If _myController Is Nothing Then
                _myController = New RelationExporterFormController
            End If
            Return _myController
        End Get
    End Property

    Public Sub New()
        Try
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            '  Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            AddHandler Me.Load, AddressOf Me_Load
            AddHandler Me.Resize, AddressOf Me_Resize
            AddHandler cntExportXlsx.Click, AddressOf cntExportXlsx_Click
            AddHandler cntClose.Click, AddressOf cntClose_Click
            AddHandler cntRelations.AfterSelect, AddressOf cntRelations_AfterSelect
            Dim tt As New ToolTip
            tt.SetToolTip(cntExportXlsx, My.Resources.ExporterResource.XlsxFormat)

            ' Called once directly so the minimum size and the control layout are applied before
            ' the form is first shown.
            Me_Resize(Me, New EventArgs)

        Catch ex As Exception
            Dim err As New Message()
            err.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Group nodes are root nodes keyed by the group name, and their children are keyed Group/Name
    ''' and labelled with the alias. Ungrouped tables become root nodes keyed by their name. The
    ''' export button starts disabled and is enabled once any preselected relation is added.
    ''' </summary>
    Private Sub DisplayRelations()
        cntExportXlsx.Enabled = False

        Dim noGroupRelations As New List(Of Relation)

        Dim Relations As RelationCollection = MyController.GetRelationsByGroup()
        ' Ungrouped entries sort first, then groups by name. Within a group, entries without an
        ' alias come before the rest, which are ordered by alias. For example, groups "", Abfragen
        ' and Basis come out in that order.
        Relations.Sort(Function(x, y)
                           If String.IsNullOrEmpty(x.Group) AndAlso String.IsNullOrEmpty(y.Group) Then
                               Return 0
                           ElseIf String.IsNullOrEmpty(x.Group) Then
                               Return -1
                           ElseIf String.IsNullOrEmpty(y.Group) Then
                               Return 1
                           ElseIf x.Group = y.Group Then
                               If String.IsNullOrEmpty(x.Alias) AndAlso String.IsNullOrEmpty(y.Alias) Then
                                   Return 0
                               ElseIf String.IsNullOrEmpty(x.Alias) Then
                                   Return -1
                               ElseIf String.IsNullOrEmpty(y.Alias) Then
                                   Return 1
                               Else
                                   Return x.Alias.CompareTo(y.Alias)
                               End If
                           Else
                               Return x.Group.CompareTo(y.Group)
                           End If
                       End Function)
        For Each relation In Relations
            If String.IsNullOrEmpty(relation.Group) Then
                noGroupRelations.Add(relation)
            Else
                ' The group node is created for the first relation of that group and reused for
                ' the later ones.
                If cntRelations.GetNodeByKey(relation.Group) Is Nothing Then
                    cntRelations.Nodes.Add(New UltraTreeNode(relation.Group, relation.Group))
                End If
                Dim node = cntRelations.Nodes.Item(relation.Group)
                Dim relationNode = New UltraTreeNode($"{relation.Group}/{relation.Name}", relation.Alias)
                node.Nodes.Add(relationNode)
                ' A preselected relation expands its group so that the selection is visible.
                relationNode.Selected = relation.Selected
                If relation.Selected Then
                    node.Expanded = True
                    cntExportXlsx.Enabled = True
                End If
            End If
        Next

        ' Ungrouped relations are added after all group nodes, so they appear below the groups
        ' even though they sorted first.
        For Each relation In noGroupRelations
            Dim relationNode = New UltraTreeNode(relation.Name, relation.Alias)
            cntRelations.Nodes.Add(relationNode)
            relationNode.Selected = relation.Selected
            If relation.Selected Then
                cntExportXlsx.Enabled = True
            End If
        Next
    End Sub

    Private Sub Me_Load(sender As Object, e As EventArgs)
        Try
            ' The first command-line argument is the program path, which RemoveAt(0) drops. Any
            ' further arguments are table names, which are exported by Name only, and the form
            ' then closes without showing the tree.
            Dim args() As String = Environment.GetCommandLineArgs
            Dim relations As New RelationCollection(args.Select(Function(x) New Relation With {.Name = x}))
            relations.RemoveAt(0)
            If relations.Count > 0 Then
                MyController.Export2Excel(relations)
                Me.Close()
            Else
                DisplayRelations()
            End If
        Catch ex As Exception
            Dim err As New Message()
            err.Show(ex)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the form at least 330 by 330 pixels. The tree is as wide as the form minus two
    ''' 20-pixel margins and 100 pixels shorter than the form. Both buttons sit 76 pixels above the
    ''' bottom edge, one on each side of the centre. At width 400 the tree is 360 wide and the close
    ''' button starts at x 200.
    ''' </summary>
    Private Sub Me_Resize(sender As Object, e As EventArgs)
        Dim margin As Integer = 20
        Dim space As Integer = 10

        If Me.Width < 330 Then
            Me.Width = 330
        End If

        If Me.Height < 330 Then
            Me.Height = 330
        End If

        cntRelations.Size = New Size(Me.Width - (2 * margin), Me.Height - 100)
        cntExportXlsx.Location = New Point(Me.Width / 2 - cntExportXlsx.Width - space - 10, Me.Height - 76)
        cntClose.Location = New Point(Me.Width / 2 + space - 10, Me.Height - 76)
    End Sub

    Private Sub cntExportXlsx_Click(sender As Object, e As EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The export list is rebuilt from the current tree selection on every click, so
            ' earlier choices do not carry over.
            MyController.RelationsToExport.Clear()
            For Each node As UltraTreeNode In cntRelations.SelectedNodes
                If node.Parent Is Nothing Then
                    MyController.RelationsToExport.Add(New Relation(node.Key, node.Text))
                Else
                    ' Child keys have the form Group/Name, so the parent key and the slash are cut
                    ' off. For example, parent Abfragen with key Abfragen/Query1 gives Query1.
                    MyController.RelationsToExport.Add(New Relation(node.Key.Substring(node.Parent.Key.Length + 1), node.Text))
                End If
            Next

            MyController.Export2Excel()
        Catch ex As Exception
            Dim err As New Message()
            err.Show(ex)
        Finally
            ' The selection is cleared and the cursor restored whether or not the export
            ' succeeded.
            cntRelations.SelectedNodes.Clear()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Group nodes, recognised by having children, are deselected and left out of the count. The
    ''' export button is therefore enabled only while at least one table node stays selected.
    ''' </summary>
    Private Sub cntRelations_AfterSelect(sender As Object, e As SelectEventArgs)
        Dim cnt As Integer = cntRelations.SelectedNodes.Count
        For Each node As UltraTreeNode In e.NewSelections
            If node.Nodes.Count > 0 Then
                node.Selected = False
                cnt = cnt - 1
            End If
        Next
        cntExportXlsx.Enabled = cnt > 0
    End Sub

    Private Sub cntClose_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub
End Class
End Namespace
