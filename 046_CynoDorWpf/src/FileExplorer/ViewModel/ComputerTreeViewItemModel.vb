Imports System.Collections.ObjectModel
Imports System.IO
Imports CynoDor.Wpf.ViewModel
Imports CynoDor.Wpf.Windows.ViewModel

Namespace FileExplorer.ViewModel

    ''' <summary>
    ''' Represents the Computer as Root-Directory
    ''' </summary>
    Public Class ComputerTreeViewItemModel
        Inherits FileExplorerTreeViewItemModelBase

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ComputerTreeViewItemModel"/> class.
        ''' </summary>
        Public Sub New()
            ' Defaults: children are not loaded up front, the name is editable and there is no
            ' file filter.
            Me.New(False, True, String.Empty)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ComputerTreeViewItemModel" /> class.
        ''' </summary>
        ''' <param name="loadFiles">Initializes the Children when the instance is created.</param>
        Public Sub New(loadFiles As Boolean, isEditable As Boolean, filter As String)
            Me.New(Nothing, True, loadFiles, isEditable, filter)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ComputerTreeViewItemModel"/> class.
        ''' </summary>
        ''' <param name="parent">The parent in the tree.</param>
        ''' <param name="isExpandedInitialy">Determins if the item is expanded when the instance is created.</param>
        ''' <param name="loadFiles">Initializes the Children when the instance is created.</param>
        Public Sub New(parent As FileExplorerTreeViewItemModelBase, isExpandedInitialy As Boolean, loadFiles As Boolean, isEditable As Boolean, filter As String)
            MyBase.New(parent, isExpandedInitialy, loadFiles, isEditable, filter)
            ' The base constructor always ends with IsExpanded False, so the requested state is
            ' set again here. The root item (no parent) always takes the passed value.
            If (isExpandedInitialy = True) OrElse parent Is Nothing Then Me.IsExpanded = isExpandedInitialy
            _name = My.Computer.Name
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property ImageSource As String
            Get
                Return "..\..\Images\computer.png"
            End Get
        End Property
#End Region

#Region "Methods"

        ''' <summary>
        ''' Loads the Children to Show in the Filedisplay
        ''' </summary>
        Protected Overrides Sub LoadFilesAndDirectories()

            Try
                ' This must come before any Add. Reading Children while the base collection is
                ' Nothing calls this method again.
                Children = New ObservableCollection(Of TreeViewItemViewModel)
                ' Drives that are not ready are skipped, for example a card reader with no card.
                ' The order is by drive name, so C:\ comes before D:\.
                For Each directory As DriveInfo In My.Computer.FileSystem.Drives.Where(Function(d) d.IsReady).OrderBy(Function(d) d.Name).Select(Function(d) d)
                    Children.Add(New DriveTreeViewItemModel(directory, Me, DoLoadFiles, IsEditable, FileFilter))
                Next
            Catch ex As Exception
                ' Drives added before the failure stay in the list, and the error item is appended
                ' after them.
                Children.Add(New ErrorMessageTreeViewItemModel(ex, Me))
                Fehler.Message.Show(ex)
            Finally
                ' This is set even after a failure, so the next expand clears the old items before
                ' reloading.
                ChildrenLoaded = True
            End Try
        End Sub

#End Region
    End Class
End Namespace
