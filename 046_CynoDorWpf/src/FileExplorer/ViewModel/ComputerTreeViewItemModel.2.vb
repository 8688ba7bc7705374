Imports System.Collections.ObjectModel
Imports System.IO

Namespace FileExplorer.ViewModel
    ''' <summary>
    ''' Tree node for one drive. Its children are the root folders, skipping any with the System
    ''' attribute, followed by the root files when DoLoadFiles is set.
    ''' </summary>
    Public Class DriveTreeViewItemModel
        Inherits FileExplorerTreeViewItemModelBase

        Private _driveInfo As DriveInfo

        ''' <summary>
        ''' Initialisiert ein neues Objekt der Klasse  <see cref="DriveTreeViewItemModel"/>.
        ''' </summary>
        ''' <param name="drive">Übergibt ein übergeordnetes Laufwerk.</param>
        Public Sub New(drive As DriveInfo, parent As ComputerTreeViewItemModel)
            ' Defaults: files are not loaded, the node is editable, and there is no file filter.
            Me.New(drive, parent, False, True, String.Empty)
        End Sub

        ''' <summary>
        ''' Initialisiert ein neues Objekt der Klasse  <see cref="DriveTreeViewItemModel"/>.
        ''' </summary>
        ''' <param name="drive">Übergibt ein übergeordnetes Laufwerk.</param>
        Public Sub New(drive As DriveInfo, parent As ComputerTreeViewItemModel, loadFiles As Boolean, isEditable As Boolean, filter As String)
            MyBase.New(parent, False, loadFiles, isEditable, filter)
            Me.DriveInfo = drive
        End Sub

        ''' <summary>
        ''' Übergibt oder ermittelt ein Laufwerk.
        ''' </summary>
        Public Property DriveInfo() As DriveInfo
            Get
                Return _driveInfo
            End Get
            Set(value As DriveInfo)
                _driveInfo = value
            End Set
        End Property

        ''' <summary>
        ''' Ermittelt die Image Source.
        ''' </summary>
        Public ReadOnly Property ImageSource As String
            Get
                ' Network and CD drives get their own icon. Every other DriveType (fixed,
                ' removable, RAM, unknown) uses the plain drive icon.
                Select Case DriveInfo.DriveType
                    Case DriveType.Network
                        Return "..\..\Images\drive_network.png"
                    Case DriveType.CDRom
                        Return "..\..\Images\drive_cd.png"
                    Case Else
                        Return "..\..\Images\drive.png"
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Ermittelt den Namen.
        ''' </summary>
        Public Overrides ReadOnly Property Name() As String
            Get
                ' The name is built once and cached in _name, so replacing DriveInfo later does
                ' not change the displayed name. Example: label "Daten" on "D:\" gives "Daten
                ' (D:\)".
                If (_name Is Nothing) Then
                    Dim label As String = Nothing
                    Try
                        label = DriveInfo.VolumeLabel
                    Catch ex As IOException
                        label = Nothing
                    End Try
                    If (Not String.IsNullOrEmpty(label)) Then
                        _name = String.Format("{0} ({1})", label, DriveInfo.Name)
                    Else
                        _name = DriveInfo.Name
                    End If
                End If
                Return _name
            End Get
        End Property

        Public Overrides ReadOnly Property Directory As DirectoryInfo
            Get
                Return DriveInfo.RootDirectory
            End Get
        End Property

        ''' <summary>
        ''' Ermittelt enthaltene Verzeichnisse.
        ''' </summary>
        Protected Overrides Sub LoadFilesAndDirectories()
            Try
                ' The list is replaced on every load so that reloading does not duplicate entries.
                Me.Children = New ObservableCollection(Of CynoDor.Wpf.ViewModel.TreeViewItemViewModel)()

                ' Folders are sorted by name and added before any files.
                For Each item In DriveInfo.RootDirectory.GetDirectories().Where(Function(di1) (di1.Attributes And FileAttributes.System) <> FileAttributes.System).OrderBy(Function(d) d.Name)
                    ' Child folders inherit the filter, file-loading and edit flags of this drive.
                    Children.Add(New DirectoryTreeViewItemModel(item, Me) With {.FileFilter = FileFilter, .DoLoadFiles = DoLoadFiles, .IsEditable = IsEditable})
                Next

                If (Me.DoLoadFiles = True) Then
                    Dim files As IOrderedEnumerable(Of FileInfo)
                    ' An empty filter lists all files. Otherwise the filter is a GetFiles search
                    ' pattern such as "*.txt".
                    If (FileFilter.IsEmpty()) Then
                        files = DriveInfo.RootDirectory.GetFiles().OrderBy(Function(d) d.Name)
                    Else
                        files = DriveInfo.RootDirectory.GetFiles(FileFilter).OrderBy(Function(d) d.Name)
                    End If

                    For Each item In files
                        Children.Add(New FileTreeViewItemModel(item, Me) With {.DoLoadFiles = DoLoadFiles, .IsEditable = IsEditable})
                    Next
                End If
            Catch ex As Exception
                ' Any failure, such as access denied or a drive that is not ready, is not
                ' rethrown. It becomes an error node after the children already added.
                Children.Add(New CynoDor.Wpf.Windows.ViewModel.ErrorMessageTreeViewItemModel(ex, Me))
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Speichert ein Netzwerkarbeitsplatz.
    ''' </summary>
    Public Class NetworkComputerTreeViewItemModel
        Inherits ComputerTreeViewItemModel

        ''' <summary>
        ''' The description is shown in brackets after the computer name only when it is not empty.
        ''' </summary>
        Private _description As String
        Private _computername As String

        ''' <summary>
        ''' Initialisiert ein neues Objekt der Klasse <see cref="NetworkComputerTreeViewItemModel"/>.
        ''' </summary>
        ''' <param name="name">Übergibt den Namen.</param>
        ''' <param name="description">Übergibt die Beschreibung.</param>
        ''' <param name="parent">Übergibt das übergeordnete Netzwerktreeviewitem.</param>
        Public Sub New(parent As FileExplorerTreeViewItemModelBase, name As String, description As String)
            Me.New(parent, name, description, False, True, String.Empty)
        End Sub

        ''' <summary>
        ''' Initialisiert ein neues Objekt der Klasse <see cref="NetworkComputerTreeViewItemModel"/>.
        ''' </summary>
        ''' <param name="name">Übergibt den Namen.</param>
        ''' <param name="description">Übergibt die Beschreibung.</param>
        ''' <param name="parent">Übergibt das übergeordnete Netzwerktreeviewitem.</param>
        Public Sub New(parent As FileExplorerTreeViewItemModelBase, name As String, description As String, loadFiles As Boolean, isEditable As Boolean, filter As String)
            MyBase.New(parent, False, loadFiles, isEditable, filter)

            ' Tree initial einklappen, da sonst custom Cursor in Butten fehler auftritt.
            Me.IsExpanded = False

            ' The computer name can only be set here; it is fixed after construction.
            Me.Computername = name
            Me._description = description
        End Sub

        ''' <summary>
        ''' Übergibt oder ermittelt den Namen des Computers.
        ''' </summary>
        Public Property Computername() As String
            Get
                Return _computername
            End Get
            Private Set(value As String)
                _computername = value
            End Set
        End Property

        ''' <summary>
        ''' Ermittelt ein Name.
        ''' </summary>
        Public Overrides ReadOnly Property Name() As String
            Get
                If (Not String.IsNullOrEmpty(Me._description)) Then
                    ' Example: "SRV01" with description "Fileserver" gives "SRV01 (Fileserver)".
                    Return String.Format("{0} ({1})", Me._computername, Me._description)
                Else
                    Return Me._computername
                End If
            End Get
        End Property

        Protected Overrides Sub LoadFilesAndDirectories()
            Try
                Children = New ObservableCollection(Of CynoDor.Wpf.ViewModel.TreeViewItemViewModel)()

                ' Each share becomes a folder node with a UNC path, sorted by share name. Example:
                ' computer "SRV01" and share "Daten" give "\\SRV01\Daten".
                For Each item In NetworkHelper.GetComputerSharesFromNetwork(Me._computername).Values.OrderBy(Function(d) d.Name)
                    Dim combine As String = Path.Combine("\\" + Me._computername, item.Name)
                    ' Share nodes take IsEditable from this computer node.
                    Dim parentTo As New DirectoryInfo(combine)
                    ' Menge an Subdirectorys nachladen.
                    Children.Add(New DirectoryTreeViewItemModel(parentTo, Me) With {.DoLoadFiles = DoLoadFiles, .IsEditable = IsEditable, .FileFilter = FileFilter})
                Next
            Catch ex As Exception
                ' A failed share lookup is shown as an error node instead of being rethrown.
                Children.Add(New CynoDor.Wpf.Windows.ViewModel.ErrorMessageTreeViewItemModel(ex, Me))
            End Try

        End Sub
    End Class

    ''' <summary>
    ''' Speichert der Netzarbeitsplätze.
    ''' </summary>
    Public Class NetworkRootTreeViewItemModel
        Inherits FileExplorerTreeViewItemModelBase

        Public Sub New()
            ' Defaults: files are not loaded, nodes are editable, and there is no file filter.
            Me.New(False, True, String.Empty)
        End Sub

        ''' <summary>
        ''' Initialisiert ein neues Objekt der Klasse <see cref="NetworkRootTreeViewItemModel"/>.
        ''' </summary>
        Public Sub New(loadFiles As Boolean, isEditable As Boolean, filter As String)
            ' The network root is a top-level node and has no parent.
            MyBase.New(Nothing, False, loadFiles, isEditable, filter)
        End Sub

        ''' <summary>
        ''' Ermittelt die Image Source.
        ''' </summary>
        Public ReadOnly Property ImageSource As String
            Get
                Return "..\..\Images\network.png"
            End Get
        End Property

        ''' <summary>
        ''' Ermittelt ein Name.
        ''' </summary>
        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Netzwerk"
            End Get
        End Property

        ''' <summary>
        ''' Ermittelt enthaltene Verzeichnisse.
        ''' </summary>
        Protected Overrides Sub LoadFilesAndDirectories()
            ' TreeView kann Evt Listen enthalten. Also Children Invalide.
            Children = New ObservableCollection(Of CynoDor.Wpf.ViewModel.TreeViewItemViewModel)()

            Try
                Dim entries = NetworkHelper.GetDomainsInNetwork().OrderBy(Function(d) d.Name)

                ' With more than one domain, each domain gets its own node. With zero or one
                ' domain, the domain level is skipped and computers are listed directly under the
                ' root, unsorted.
                If (entries.Count() > 1) Then
                    For Each entry In entries
                        Children.Add(New NetworkDomainTreeViewItemModel(entry.Name, Me, DoLoadFiles, IsEditable, FileFilter))
                    Next
                Else
                    ' Hauptclusternamen richtig auswerten und notfalls anzeigen.
                    Dim computers As List(Of NetworkEntryInfo) = NetworkHelper.GetComputersInNetwork()
                    For Each item As NetworkEntryInfo In computers
                        Children.Add(New NetworkComputerTreeViewItemModel(Me, item.Name, item.Description, DoLoadFiles, IsEditable, FileFilter))
                    Next
                End If
            Catch ex As Exception
                ' Failures from the domain or computer lookup become an error node.
                Children.Add(New CynoDor.Wpf.Windows.ViewModel.ErrorMessageTreeViewItemModel(ex, Me))
            End Try
        End Sub
    End Class

End Namespace
