' A dialog that lets the user pick a directory from a tree of drives, folders and network domains.
' Its DataContext is a single DirectoryBrowserManagement, created on first use, and
' InitialDirectory and DirectoryName pass straight through to it. Changing the tree selection
' writes the chosen path or name into DirectoryName and remembers a selected folder node, which F2
' then switches into edit mode. OK and Cancel set DialogResult and close the window. Each handler
' shows exceptions through Message.Show instead of passing them on.
Imports System.Windows.Input
Imports CynoDor.Wpf.FileExplorer.ViewModel
Imports CynoDor.Wpf.Fehler

Namespace FileExplorer
    Public Class DirectoryBrowser

        Private _directoryBrowserManagement As ViewModel.DirectoryBrowserManagement
        Private _selectedDirectory As DirectoryTreeViewItemModel

        ''' <summary>
        ''' The binding runs after InitializeComponent, so the XAML bindings find the management
        ''' object. If creating it fails, the error is only shown, and the window is still built but
        ''' has no DataContext.
        ''' </summary>
        Public Sub New()
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            Try
                ' Binden des DataContext.
                Me.DataContext = Me.DirectoryBrowserManagement
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Produziert sich einen Verwaltung von Laufwerken.
        ''' </summary>
        Private ReadOnly Property DirectoryBrowserManagement As ViewModel.DirectoryBrowserManagement
            Get
                ' Created on first access and kept afterwards, so the DataContext and both public
                ' properties always work on the same instance.
                If (_directoryBrowserManagement Is Nothing) Then
                    _directoryBrowserManagement = New ViewModel.DirectoryBrowserManagement
                End If

                Return _directoryBrowserManagement
            End Get
        End Property

        ''' <summary>
        ''' Übergibt oder ermittelt ein Ausgangsverzeichnis.
        ''' </summary>
        Public Property InitialDirectory() As String
            Get
                Return DirectoryBrowserManagement.InitialDirectory
            End Get
            Set(ByVal Value As String)
                DirectoryBrowserManagement.InitialDirectory = Value
            End Set
        End Property

        ''' <summary>
        ''' Übergibt oder ermittelt ein Verzeichnis.
        ''' </summary>
        Public Property DirectoryName() As String
            Get
                Return DirectoryBrowserManagement.DirectoryName
            End Get
            Set(ByVal Value As String)
                DirectoryBrowserManagement.DirectoryName = Value
            End Set
        End Property

        Private Property SelectedDirectory() As DirectoryTreeViewItemModel
            Get
                Return _selectedDirectory
            End Get
            Set(value As DirectoryTreeViewItemModel)
                _selectedDirectory = value
            End Set
        End Property

        ''' <summary>
        ''' Setzt DialogResult auf true.
        ''' </summary>
        Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            Try
                Me.DialogResult = True
                Me.Close()
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Setzt DialogResult auf false.
        ''' </summary>
        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            Try
                Me.DialogResult = False
                Me.Close()
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub


        Private Sub TreeView_SelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object))
            Try
                ' Cleared first so that a drive, domain or any other node leaves no old folder
                ' behind, and F2 only acts on a folder node.
                SelectedDirectory = Nothing
                Dim Tree As System.Windows.Controls.TreeView = CType(sender, System.Windows.Controls.TreeView)
                If (Tree.SelectedItem IsNot Nothing AndAlso TypeOf Tree.SelectedItem Is DriveTreeViewItemModel) Then
                    ' A drive gives its root name, for example "C:\". Any node type not handled
                    ' here, or no selection at all, leaves DirectoryName at its previous value.
                    Me.DirectoryName = CType(Tree.SelectedItem, DriveTreeViewItemModel).DriveInfo.Name
                ElseIf (Tree.SelectedItem IsNot Nothing AndAlso TypeOf Tree.SelectedItem Is DirectoryTreeViewItemModel) Then
                    Me.DirectoryName = CType(Tree.SelectedItem, DirectoryTreeViewItemModel).Directory.FullName

                    SelectedDirectory = CType(Tree.SelectedItem, DirectoryTreeViewItemModel)
                ElseIf (Tree.SelectedItem IsNot Nothing AndAlso TypeOf Tree.SelectedItem Is NetworkDomainTreeViewItemModel) Then
                    ' For a domain node the value is the domain name, not a file system path.
                    Me.DirectoryName = CType(Tree.SelectedItem, NetworkDomainTreeViewItemModel).Name
                End If
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' KeyDown Verwaltung.
        ''' </summary>
        Private Sub TreeView_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
            Try
                ' Only F2 is handled. Other keys pass through, and the event is not marked as
                ' handled.
                Select Case e.Key
                    Case Key.F2
                        Me.SetCurrentItemInEditMode(True)

                End Select
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Setzt beim Rename in ein Lookup Modus.
        ''' </summary>
        Private Sub SetCurrentItemInEditMode(editMode As Boolean)
            ' Edit mode changes only when a folder node is selected and that node allows editing.
            ' Otherwise the call does nothing.
            If (SelectedDirectory IsNot Nothing AndAlso SelectedDirectory.IsEditable = True) Then
                SelectedDirectory.IsInEditMode = editMode
            End If
        End Sub

    End Class
End Namespace
