' A WPF dialog that lets the user browse tables and pick one or several, either from file-system
' directories or from database paths, or pick a single file to open or save. Each constructor
' chains to the parameterless one, sets Mode, TableType and the initial table or path, and then
' assigns DataContext = ViewModel. That first access builds a TableBrowserVM from whichever
' initial value is set, so those values must be assigned before it. The event handlers keep the
' ListView selection, the select-all header checkbox and the view model's SelectedItems,
' SelectedItem and Count in step. The SelectMode and SelectDBPath flags decide whether
' LvTablesSelection marks only the initial table or bulk-selects tables, and callers read the
' result through the public read-only properties after the dialog closes.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports CynoDor.Project.Management.Client.Controls.FileExplorer.ViewModel
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.Management.Client.PathManagement
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData

Namespace GroupManagement
    Public Class TableBrowser

        ''' <summary>
        ''' Title used for the file-selection variants; TreeView_SelectedItemChanged and MeClose
        ''' compare Title against it, so a window with this title never has SelectMode forced on by
        ''' the tree and never saves its position.
        ''' </summary>
        Private Const ConstFileSelect As String = "Dateiauswahl"

#Region "Members"

        ''' <summary>
        ''' Every other constructor chains here through Me.New(), so the XAML controls exist before
        ''' they are touched; the help button gets its directory and version from the application
        ''' info.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
            btnHelp.HelpDirectory = ApplicationInfo.GetInfo.HelpDirectory
            btnHelp.Version = ApplicationInfo.GetInfo.HelpVersion
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Re-entrancy guard set while the header checkbox adds or removes selections; while it is
        ''' set, ResetCheckAll returns at once, so the header keeps the state the user chose.
        ''' </summary>
        Private Property CheckAllInProgress As Boolean

        ''' <summary>
        ''' Set while ResetCheckAll changes the header checkbox, so the header's Checked, Unchecked
        ''' and Indeterminate handlers return without touching the selection.
        ''' </summary>
        Private Property CheckSingleInProgress As Boolean
        ''' <summary>
        ''' Set by the constructors, and overwritten by the SelectedItems and SelectedItem getters
        ''' according to the first selected item.
        ''' </summary>
        Public Property TableType As TableTypeEnum

        ''' <summary>
        ''' Passed to the view model only on the database-path and file-path creation paths;
        ''' Lvtables_MouseDoubleClick ignores double clicks when it is Edit.
        ''' </summary>
        Private Property Mode As TableBrowserMode

        ''' <summary>
        ''' Which of these is non-null picks the view model constructor; InitialTable takes
        ''' precedence over both, and the file path is the fallback even when it is Nothing.
        ''' </summary>
        Private Property InitialFilePath As FilePath
        Private Property InitialDatabasePath As DatabasePath

        ''' <summary>
        ''' Table the dialog opens for; its group's tables are excluded from bulk selection, and its
        ''' file name or display name marks the single item to preselect.
        ''' </summary>
        Private Property InitialTable As Table

        ''' <summary>
        ''' Read only when the view model is created, so constructors set it before DataContext is
        ''' assigned; ImportExport is passed only to the file-path view model constructor and also
        ''' stops the window position from being saved.
        ''' </summary>
        Public Property FileFilters As String
        Public Property ImportExport As Boolean

        ''' <summary>
        ''' Besides deciding whether MeClose saves the window position, it is part of the condition
        ''' under which a tree selection switches SelectMode on.
        ''' </summary>
        Public Property SaveWinSize As Boolean
        ''' <summary>
        ''' True means a directory or database change bulk-selects items (every item, or those not
        ''' already in the initial table's group); False makes LvTablesSelection target only the
        ''' initial table.
        ''' </summary>
        Public Property SelectMode As Boolean

        ''' <summary>
        ''' True once the database source is active; it routes LvTablesSelection to its database
        ''' branches and makes the database combo box re-run the preselection.
        ''' </summary>
        Public Property SelectDBPath As Boolean = False

        Private _viewModel As TableBrowserVM

        ''' <summary>
        ''' Built lazily on first access and then cached, so changes to InitialTable,
        ''' InitialDatabasePath, InitialFilePath, TableType, Mode, FileFilters or ImportExport after
        ''' that point are not seen. For example, the (tbl) constructor sets only InitialTable, so
        ''' the view model is built from that table and FileFilters alone.
        ''' </summary>
        Private ReadOnly Property ViewModel As TableBrowserVM

            Get
                If _viewModel Is Nothing Then
                    If InitialTable IsNot Nothing Then
                        _viewModel = New TableBrowserVM(InitialTable, FileFilters, Me)

                    ElseIf InitialDatabasePath IsNot Nothing Then
                        _viewModel = New TableBrowserVM(InitialDatabasePath, TableType, Mode, FileFilters, Me)

                    Else
                        _viewModel = New TableBrowserVM(InitialFilePath, TableType, Mode, FileFilters, Me, ImportExport)
                    End If

                    ' Subscribed exactly once because this block runs only when the view model is
                    ' created; the view model raises OpenDialog to have the window show a
                    ' FilePathWindow.
                    AddHandler _viewModel.OpenDialog, AddressOf ViewModel_OpenDialog

                    ' The list's selection mode is copied at creation time only, so later
                    ' SelectionMode changes must be pushed to ListMultipleSelect by hand.
                    If LvTables.SelectionMode = SelectionMode.Single Then
                        _viewModel.ListMultipleSelect = False
                    Else
                        _viewModel.ListMultipleSelect = True
                    End If
                End If

                Return _viewModel
            End Get
        End Property

        ''' <summary>
        ''' Reading this also updates TableType: a first selected item with a DatabasePath gives
        ''' Database, any other gives File. An empty selection leaves TableType as it was, and the
        ''' list returned is the view model's own list.
        ''' </summary>
        Public ReadOnly Property SelectedItems As List(Of TableItem)
            Get

                If ViewModel.SelectedItems.IsNotEmpty Then
                    Dim tblItem As TableItem = ViewModel.SelectedItems.First

                    If tblItem.DatabasePath IsNot Nothing Then
                        TableType = TableTypeEnum.Database
                    Else
                        TableType = TableTypeEnum.File
                    End If
                End If

                Return ViewModel.SelectedItems
            End Get
        End Property

        Public ReadOnly Property Items As List(Of TableItem)
            Get
                Return ViewModel.Items
            End Get
        End Property

        ''' <summary>
        ''' Same TableType update as SelectedItems, derived from the first entry of the selection
        ''' list, while the value returned is the view model's SelectedItem.
        ''' </summary>
        Public ReadOnly Property SelectedItem As TableItem
            Get

                If ViewModel.SelectedItems.IsNotEmpty Then
                    Dim tblItem As TableItem = ViewModel.SelectedItems.First

                    If tblItem.DatabasePath IsNot Nothing Then
                        TableType = TableTypeEnum.Database
                    Else
                        TableType = TableTypeEnum.File
                    End If
                End If

                Return ViewModel.SelectedItem
            End Get
        End Property

        Public ReadOnly Property ResolveViews As Boolean
            Get
                Return ViewModel.ResolveView
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return ViewModel.SelectedFileName
            End Get
        End Property

        Public ReadOnly Property FileDirectory As DirectoryInfo
            Get
                Return ViewModel.CurrentDirectory
            End Get
        End Property

        Public ReadOnly Property NewFilepathGenerated As Boolean
            Get
                Return ViewModel.NewFilepathGenerated
            End Get
        End Property

        ''' <summary>
        ''' Reloads the record from the data store by the Id of the view model's current file path
        ''' instead of returning the view model's object.
        ''' </summary>
        Public ReadOnly Property SelectedFilePath As FilePath

            Get
                Return ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetFilePath(ViewModel.CurrentFilePath.Id)
            End Get

        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Browse constructor for a file path with no initial table; SelectMode ends True, so
        ''' choosing a directory selects every listed table.
        ''' </summary>
        Public Sub New(tblType As TableTypeEnum, initialFilePath As FilePath)
            Me.New()
            Try
                Helper.RestoreWindowStartupLocation(Me)

                Mode = TableBrowserMode.Browse
                Me.TableType = tblType

                Me.InitialFilePath = initialFilePath
                ' First access to ViewModel, made only after InitialFilePath is set, so the view
                ' model is built from the file path.
                DataContext = ViewModel

                ViewModel.SelectedFilefilter = "Table"

                ' Maps the table type to the source radio buttons: Database checks the database
                ' button and sets SelectDBPath; FileSystem hides the database button; Sheet hides
                ' both buttons; any other value checks the file button.
                Select Case TableType
                    Case TableTypeEnum.Database
                        btnFilePath.IsChecked = False
                        btnDataBasePath.IsChecked = True
                        SelectDBPath = True
                    Case TableTypeEnum.FileSystem
                        btnFilePath.IsChecked = True
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case TableTypeEnum.Sheet
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                        btnFilePath.Visibility = Visibility.Collapsed
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case Else
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                End Select

                ' SaveWinSize lets MeClose store the position, and SelectMode True makes directory
                ' changes bulk-select.
                SaveWinSize = True

                SelectMode = True
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Same as the file-path constructor, but with an initial table; since InitialTable is set,
        ''' the view model is built from the table and the file path is not used to create it.
        ''' RestoreWindowStartupLocation runs outside the Try here, so an exception from it reaches
        ''' the caller.
        ''' </summary>
        Public Sub New(tblType As TableTypeEnum, initialFilePath As FilePath, tbl As Table)
            Me.New()
            Helper.RestoreWindowStartupLocation(Me)

            Try
                Mode = TableBrowserMode.Browse
                Me.TableType = tblType
                Me.InitialFilePath = initialFilePath
                InitialTable = tbl
                DataContext = ViewModel

                ViewModel.SelectedFilefilter = "Table"

                Select Case TableType
                    Case TableTypeEnum.Database
                        btnFilePath.IsChecked = False
                        btnDataBasePath.IsChecked = True
                        SelectDBPath = True
                    Case TableTypeEnum.FileSystem
                        btnFilePath.IsChecked = True
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case TableTypeEnum.Sheet
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                        btnFilePath.Visibility = Visibility.Collapsed
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case Else
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                End Select

                SaveWinSize = True

                SelectMode = True
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Database-path constructor; with a table given, the view model is still built from the
        ''' table, and with tbl Nothing it is built from the database path.
        ''' </summary>
        Public Sub New(tblType As TableTypeEnum, initialDatabasePath As DatabasePath, tbl As Table)
            Me.New()
            Helper.RestoreWindowStartupLocation(Me)

            Try
                Mode = TableBrowserMode.Browse
                Me.TableType = tblType
                Me.InitialDatabasePath = initialDatabasePath
                InitialTable = tbl

                If InitialTable IsNot Nothing Then
                    Dim displayName As String = InitialTable.DisplayName
                    If Not String.IsNullOrEmpty(displayName) Then
                        ' Appends the table's display name to the XAML title, e.g. "Tables" with
                        ' display name "Orders" becomes "Tables - Orders".
                        Title = String.Format("{0} - {1}", Title, displayName)
                    End If
                End If

                DataContext = ViewModel

                ViewModel.SelectedFilefilter = "Table"

                Select Case TableType
                    Case TableTypeEnum.Database
                        btnFilePath.IsChecked = False
                        btnDataBasePath.IsChecked = True
                        SelectDBPath = True
                    Case TableTypeEnum.FileSystem
                        btnFilePath.IsChecked = True
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case TableTypeEnum.Sheet
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                        btnFilePath.Visibility = Visibility.Collapsed
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case Else
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                End Select

                ' SelectMode is switched on only when the list allows several selections; a
                ' single-select list keeps SelectMode at its default, so LvTablesSelection targets
                ' the initial table.
                If lvTables.SelectionMode <> SelectionMode.Single Then SelectMode = True
                SaveWinSize = True
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' File-path constructor with a list mode; SelectMode ends False whatever lvMode is, and
        ''' the window position is not restored here.
        ''' </summary>
        Public Sub New(tblType As TableTypeEnum, initialFilePath As FilePath, tbl As Table, lvMode As String)
            Me.New()
            Try
                Mode = TableBrowserMode.Browse
                Me.TableType = tblType
                Me.InitialFilePath = initialFilePath
                InitialTable = tbl

                If lvMode = "Single" Then
                    SelectMode = False
                End If

                If InitialTable IsNot Nothing Then
                    Dim displayName As String = InitialTable.DisplayName
                    If Not String.IsNullOrEmpty(displayName) Then
                        Title = String.Format("{0} - {1}", Title, displayName)
                    End If
                End If

                DataContext = ViewModel

                ViewModel.SelectedFilefilter = "Table"

                Select Case TableType
                    Case TableTypeEnum.Database
                        btnFilePath.IsChecked = False
                        btnDataBasePath.IsChecked = True
                        SelectDBPath = True
                    Case TableTypeEnum.FileSystem
                        btnFilePath.IsChecked = True
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case TableTypeEnum.Sheet
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                        btnFilePath.Visibility = Visibility.Collapsed
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case Else
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                End Select

                SelectMode = False
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Database-path constructor that always forces a single-select list, so
        ''' LvTablesSelection's database branch picks only the item named like the initial table.
        ''' </summary>
        Public Sub New(tblType As TableTypeEnum, initialDatabasePath As DatabasePath, tbl As Table, lvMode As String)
            Me.New()
            Try
                Mode = TableBrowserMode.Browse
                Me.TableType = tblType
                Me.InitialDatabasePath = initialDatabasePath
                InitialTable = tbl

                If lvMode = "Single" Then
                    SelectMode = False
                End If

                If InitialTable IsNot Nothing Then
                    Dim displayName As String = InitialTable.DisplayName
                    If Not String.IsNullOrEmpty(displayName) Then
                        Title = String.Format("{0} - {1}", Title, displayName)
                    End If
                End If

                DataContext = ViewModel

                ViewModel.SelectedFilefilter = "Table"

                Select Case TableType
                    Case TableTypeEnum.Database
                        btnFilePath.IsChecked = False
                        btnDataBasePath.IsChecked = True
                        SelectDBPath = True
                    Case TableTypeEnum.FileSystem
                        btnFilePath.IsChecked = True
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case TableTypeEnum.Sheet
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                        btnFilePath.Visibility = Visibility.Collapsed
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case Else
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                End Select

                SelectMode = False

                ' This runs after the view model was created, so its ListMultipleSelect is
                ' updated here to match the list.
                lvTables.SelectionMode = SelectionMode.Single
                ViewModel.ListMultipleSelect = False
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Like the file-path-and-table constructor, but the caller decides through winsizesave
        ''' whether the position is saved on close; SelectMode ends False.
        ''' </summary>
        Public Sub New(tblType As TableTypeEnum, initialFilePath As FilePath, tbl As Table, lvMode As String, winsizesave As Boolean)
            Me.New()
            Helper.RestoreWindowStartupLocation(Me)

            Try
                Mode = TableBrowserMode.Browse
                Me.TableType = tblType
                Me.InitialFilePath = initialFilePath
                InitialTable = tbl

                DataContext = ViewModel
                ViewModel.SelectedFilefilter = "Table"
                SaveWinSize = winsizesave

                Select Case TableType
                    Case TableTypeEnum.Database
                        btnFilePath.IsChecked = False
                        btnDataBasePath.IsChecked = True
                        SelectDBPath = True
                    Case TableTypeEnum.FileSystem
                        btnFilePath.IsChecked = True
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case TableTypeEnum.Sheet
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                        btnFilePath.Visibility = Visibility.Collapsed
                        btnDataBasePath.Visibility = Visibility.Collapsed
                    Case Else
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                End Select

                SelectMode = False
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        'Konstruktor zum Aufruf dieser View aus dem Export etc.
        Public Sub New(tabeBrowserMode As TableBrowserMode, fileFilter As String, initialFilePath As FilePath)
            Me.New()
            Try
                ' Only Import and Export set a title; any other mode throws, the Catch shows the
                ' message, and the window is left without a DataContext.
                Select Case tabeBrowserMode
                    Case TableBrowserMode.Import
                        Title = ConstFileSelect
                    Case TableBrowserMode.Export
                        Title = "Datei speichern"
                    Case Else
                        Throw New NotImplementedException
                End Select

                ' Mode is OpenSaveFile whichever of Import or Export was given; FileFilters is
                ' assigned before DataContext so the view model receives it, and the file type and
                ' filter combo boxes are shown.
                Mode = TableBrowserMode.OpenSaveFile
                lvTables.SelectionMode = SelectionMode.Single
                TableType = TableTypeEnum.FileSystem
                Me.InitialFilePath = initialFilePath
                FileFilters = fileFilter
                DataContext = ViewModel
                btnFilePath.IsChecked = True
                btnDataBasePath.Visibility = Visibility.Collapsed
                cboFileType.Visibility = Visibility.Visible
                cboFilefilter.Visibility = Visibility.Visible
                SelectMode = False
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Constructor driven by the table alone: TableType comes from the table's TableTypeOld,
        ''' and only File and Database adjust the radio buttons. With tbl Nothing, no DataContext is
        ''' assigned; the body is not wrapped in a Try.
        ''' </summary>
        Public Sub New(tbl As Table)
            Me.New()
            InitialTable = tbl
            lvTables.SelectionMode = SelectionMode.Single
            If InitialTable IsNot Nothing Then

                Dim displayName As String = InitialTable.DisplayName
                If Not String.IsNullOrEmpty(displayName) Then
                    Title = String.Format("{0} - {1}", Title, displayName)
                End If

                Mode = TableBrowserMode.Browse
                TableType = InitialTable.TableTypeOld
                Select Case TableType
                    Case TableTypeEnum.File
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                    Case TableTypeEnum.Database
                        btnFilePath.IsChecked = False
                        btnDataBasePath.IsChecked = True
                        SelectDBPath = True
                End Select
                DataContext = ViewModel
                ViewModel.SelectedFilefilter = "Table"
            End If
            SelectMode = False
        End Sub

        ''' <summary>
        ''' Like the table-only constructor but with an explicit type; SelectDBPath is not set here
        ''' for Database, and SelectMode becomes False only when a table is given.
        ''' </summary>
        Public Sub New(tbl As Table, types As TableTypeEnum)
            Me.New()
            InitialTable = tbl
            lvTables.SelectionMode = SelectionMode.Single
            If InitialTable IsNot Nothing Then

                Dim displayName As String = InitialTable.DisplayName
                If Not String.IsNullOrEmpty(displayName) Then
                    Title = String.Format("{0} - {1}", Title, displayName)
                End If

                Mode = TableBrowserMode.Browse
                TableType = types
                Select Case TableType
                    Case TableTypeEnum.File
                        btnFilePath.IsChecked = True
                        btnDataBasePath.IsChecked = False
                    Case TableTypeEnum.Database
                        btnFilePath.IsChecked = False
                        btnDataBasePath.IsChecked = True
                End Select
                DataContext = ViewModel
                ViewModel.SelectedFilefilter = "Table"
                SelectMode = False
            End If

        End Sub

        'Import/Export Datei
        Public Sub New(ByVal impExport As Boolean)
            ' File pick for import or export without an initial path; the view model gets Nothing
            ' as its file path plus the ImportExport flag, the filter combo box stays hidden, and
            ' the file-selection title keeps the position from being saved.
            Me.New()
            Try
                Mode = TableBrowserMode.OpenSaveFile
                lvTables.SelectionMode = SelectionMode.Single
                TableType = TableTypeEnum.FileSystem
                InitialFilePath = Nothing
                ImportExport = impExport
                DataContext = ViewModel
                btnFilePath.IsChecked = True
                btnDataBasePath.Visibility = Visibility.Collapsed
                cboFileType.Visibility = Visibility.Visible
                cboFilefilter.Visibility = Visibility.Collapsed
                Title = ConstFileSelect

                SelectMode = False
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Sort state kept between header clicks: the header last sorted and its direction, used to
        ''' toggle the direction and to remove the arrow from the previous header.
        ''' </summary>
        Dim _lastHeaderClicked As GridViewColumnHeader = Nothing
        Dim _lastDirection As ListSortDirection = ListSortDirection.Ascending

        ''' <summary>
        ''' Header checkbox checked: selects every entry of the items source under the
        ''' CheckAllInProgress guard.
        ''' </summary>
        Private Sub ChkWspSelectAll_Checked(sender As Object, e As RoutedEventArgs)
            If CheckAllInProgress OrElse CheckSingleInProgress Then Return
            CheckAllInProgress = True
            For Each entry As Object In LvTables.ItemsSource
                LvTables.SelectedItems.Add(entry)
            Next
            CheckAllInProgress = False
        End Sub

        Private Sub ChkWspSelectAll_Unchecked(sender As Object, e As RoutedEventArgs)
            If CheckAllInProgress OrElse CheckSingleInProgress Then Return
            CheckAllInProgress = True
            For Each entry As Object In LvTables.ItemsSource
                LvTables.SelectedItems.Remove(entry)
            Next
            CheckAllInProgress = False
        End Sub

        ''' <summary>
        ''' Indeterminate does not change the selection directly; it re-applies the default
        ''' preselection through LvTablesSelection.
        ''' </summary>
        Private Sub ChkWspSelectAll_Indeterminate(sender As Object, e As RoutedEventArgs)
            If CheckAllInProgress OrElse CheckSingleInProgress Then Return
            CheckAllInProgress = True
            LvTablesSelection()
            CheckAllInProgress = False
        End Sub

        ''' <summary>
        ''' Finds the ListBoxItem that holds the clicked checkbox and selects it; when the event
        ''' source is not inside an item, only the header state is refreshed.
        ''' </summary>
        Private Sub ChkWspSelect_Checked(sender As Object, e As RoutedEventArgs)
            Dim container As ListBoxItem = TryCast(ItemsControl.ContainerFromElement(LvTables, TryCast(e.OriginalSource, DependencyObject)), ListBoxItem)
            If container IsNot Nothing Then container.IsSelected = True
            ResetCheckAll()
        End Sub

        Private Sub ChkWspSelect_Unchecked(sender As Object, e As RoutedEventArgs)
            Dim container As ListBoxItem = TryCast(ItemsControl.ContainerFromElement(LvTables, TryCast(e.OriginalSource, DependencyObject)), ListBoxItem)
            If container IsNot Nothing Then container.IsSelected = False
            ResetCheckAll()
        End Sub

        ''' <summary>
        ''' Sets the header checkbox to indeterminate when anything is selected and to unchecked
        ''' when nothing is, so it never becomes checked from here; e.g. with 3 items, 1 or 3
        ''' selected both give indeterminate. Column 0's header must be a CheckBox, otherwise the
        ''' CType throws.
        ''' </summary>
        Private Sub ResetCheckAll()
            If CheckAllInProgress Then Return
            Dim chkAll As CheckBox = CType(CType(LvTables.View, GridView).Columns(0).Header, CheckBox)
            CheckSingleInProgress = True
            ' IIf returns Object, and Nothing converts to an empty Boolean?, which the checkbox
            ' shows as indeterminate.
            chkAll.IsChecked = CType(IIf(LvTables.SelectedItems.Count > 0, Nothing, False), Boolean?)
            CheckSingleInProgress = False
        End Sub

        ''' <summary>
        ''' Sorts by the clicked column. A new header starts ascending and the same header toggles,
        ''' e.g. Name gives ascending, Name again gives descending, then Date gives ascending and
        ''' Name's arrow is cleared. Padding headers (the empty area past the last column) are
        ''' ignored.
        ''' </summary>
        Private Sub GridViewColumnHeaderClickedHandler(sender As Object, e As RoutedEventArgs)
            Dim headerClicked As GridViewColumnHeader = TryCast(e.OriginalSource, GridViewColumnHeader)
            Dim direction As ListSortDirection

            ' A CheckBox header's ToString includes its IsChecked state, so this check stops
            ' clicks on the select-all column from sorting.
            If headerClicked.IsNotNull AndAlso headerClicked.Column IsNot Nothing AndAlso headerClicked.Column.Header IsNot Nothing Then
                Dim isTableProp As String = headerClicked.Column.Header.ToString
                If isTableProp.Contains("IsChecked") Then
                    Exit Sub
                End If
            End If

            If headerClicked IsNot Nothing Then

                If headerClicked.Role <> GridViewColumnHeaderRole.Padding Then

                    If headerClicked IsNot _lastHeaderClicked Then
                        direction = ListSortDirection.Ascending
                    Else
                        If _lastDirection = ListSortDirection.Ascending Then
                            direction = ListSortDirection.Descending
                        Else
                            direction = ListSortDirection.Ascending
                        End If
                    End If

                    ' Only columns with a DisplayMemberBinding are sorted, by its property path;
                    ' other columns still get the arrow and become the last header clicked.
                    Dim columnBinding As Binding = CType(headerClicked.Column.DisplayMemberBinding, Binding)
                    If columnBinding.IsNotNull Then
                        Dim sortBy As String = columnBinding.Path.Path
                        Call Sort(sortBy, direction)
                    End If

                    If direction = System.ComponentModel.ListSortDirection.Ascending Then
                        ' The arrow templates are looked up in the window's resources by key; a
                        ' missing key gives Nothing and a plain header.
                        headerClicked.Column.HeaderTemplate = TryCast(Resources("HeaderTemplateArrowUp"), DataTemplate)
                    Else
                        headerClicked.Column.HeaderTemplate = TryCast(Resources("HeaderTemplateArrowDown"), DataTemplate)
                    End If

                    ' Remove arrow from previously sorted header
                    If _lastHeaderClicked IsNot Nothing Then
                        If _lastHeaderClicked IsNot headerClicked Then
                            _lastHeaderClicked.Column.HeaderTemplate = Nothing
                        End If
                    End If

                    _lastHeaderClicked = headerClicked
                    _lastDirection = direction

                End If
            End If
        End Sub

        ''' <summary>
        ''' Sorts the default collection view of the items source; clearing first keeps a single
        ''' sort key, and Refresh re-applies it.
        ''' </summary>
        Private Sub Sort(sortBy As String, direction As ListSortDirection)
            Dim collectionView As System.ComponentModel.ICollectionView = CollectionViewSource.GetDefaultView(lvTables.ItemsSource)

            collectionView.SortDescriptions.Clear()
            Dim newSortDescription As New SortDescription(sortBy, direction)
            collectionView.SortDescriptions.Add(newSortDescription)
            collectionView.Refresh()
        End Sub

        ''' <summary>
        ''' On a tree selection, sets the view model's current directory (Nothing when the selection
        ''' is not a directory model) and then preselects. With an initial table, it selects every
        ''' listed item not already in that table's group; without one, it selects every item. When
        ''' SelectMode is False, LvTablesSelection chooses the item instead.
        ''' </summary>
        Private Sub TreeView_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
            Try
                Dim dirTreeView As TreeView = DirectCast(sender, TreeView)
                Dim selectedDir As DirectoryTreeViewItemModel = TryCast(dirTreeView.SelectedItem, DirectoryTreeViewItemModel)

                ' For ordinary browse windows that save their size, this turns SelectMode on for
                ' the rest of the window's life, overriding a False set by the constructor.
                If Not ImportExport AndAlso
                    Title <> ConstFileSelect AndAlso
                    SaveWinSize = True Then
                    SelectMode = True
                End If

                If selectedDir.IsNotNull() Then
                    ViewModel.CurrentDirectory = selectedDir.Directory

                    If SelectMode Then
                        Dim lstBox As ListView = lvTables

                        If InitialTable IsNot Nothing Then
                            ' Cleared first so the selection reflects only the directory just
                            ' chosen.
                            lstBox.SelectedItems.Clear()

                            lstBox.SelectedItem = Nothing

                            ' The data store is disposed at the end of the Using; the group is
                            ' fetched fresh and its table collection loaded before enumeration.
                            Using ds As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                                Dim initialGroup As Group = ds.GetGroup(InitialTable.Group.GroupID)
                                initialGroup.Table.LazyLoad

                                Dim ExistTable As New List(Of String)

                                ' Group tables are named by file name without extension
                                ' ("orders.csv" gives "orders"), or by display name when they have
                                ' no file; the ordering does not affect the membership test below.
                                For Each tbl As Table In initialGroup.Table.OrderBy(Function(t) t.Order).ThenBy(Function(t) t.DisplayName).Select(Function(t) t)
                                    If tbl.FileName.IsNotNull Then
                                        Dim tblName As String = Path.GetFileNameWithoutExtension(tbl.FileName)
                                        ExistTable.Add(tblName.ToString)
                                    Else
                                        ExistTable.Add(tbl.DisplayName.ToString)
                                    End If
                                Next

                                Dim ItemList = lstBox.Items.Cast(Of Object).Select(Function(item As Object) CType(item, TableItem)).ToList

                                For Each listItem In ItemList
                                    Dim _exist As Boolean = False

                                    For Each tbl As String In ExistTable
                                        ' Items whose name matches a group table stay unselected;
                                        ' e.g. group tables A and B with listed items A, B and C
                                        ' select only C.
                                        If listItem.Name.IsEqual(tbl, True) Then
                                            _exist = True
                                            Exit For
                                        End If
                                    Next

                                    If Not _exist Then
                                        lstBox.SelectedItems.Add(listItem)
                                    End If
                                Next
                            End Using
                        Else
                            Dim controlsList = lstBox.Items.Cast(Of Object).Select(Function(item As Object) CType(item, TableItem)).ToList

                            For Each entry In controlsList
                                lstBox.SelectedItems.Add(entry)
                            Next
                        End If

                        ' Pushes the resulting selection, its count and the list's SelectedItem
                        ' into the view model.
                        ViewModel.SelectedItems = lstBox.SelectedItems.Cast(Of Object).Select(Function(item As Object) CType(item, TableItem)).ToList

                        ViewModel.Count = lstBox.SelectedItems.Count
                        ViewModel.SelectedItem = lstBox.SelectedItem
                    Else
                        LvTablesSelection()
                    End If
                Else
                    ViewModel.CurrentDirectory = Nothing
                End If


            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Copies the selection, the full item list and the count to the view model; events that
        ''' leave SelectedIndex at -1 are ignored, so the view model keeps its previous selection
        ''' when the list ends up empty.
        ''' </summary>
        Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
            Try
                Dim lstBox As ListView = sender
                If Not lstBox.SelectedIndex = -1 Then
                    ViewModel.SelectedItem = lstBox.SelectedItem
                    ViewModel.SelectedItems = lstBox.SelectedItems.Cast(Of Object).Select(Function(item As Object) CType(item, TableItem)).ToList
                    ViewModel.Items = lstBox.Items.Cast(Of Object).Select(Function(item As Object) CType(item, TableItem)).ToList

                    ViewModel.Count = lstBox.SelectedItems.Count

                    lstBox.ScrollIntoView(lstBox.SelectedItem)

                End If
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Only sets the view model to File and does not reload data, unlike BtnFilePathChecked.
        ''' </summary>
        Private Sub BtnPathComputer_Checked(sender As Object, e As RoutedEventArgs)
            Try
                Dim btn As RadioButton = TryCast(sender, RadioButton)

                If btn.IsNotNull AndAlso btn.IsChecked Then
                    ViewModel.TableType = TableTypeEnum.File
                End If
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Acts only when switching from a non-database type: reloads table data, marks the
        ''' database source, turns on bulk selection for multi-select lists and preselects. On a
        ''' single-select list SelectMode keeps its value, and LvTablesSelection then selects the
        ''' item named like the initial table when SelectMode is False.
        ''' </summary>
        Private Sub BtnDataBasePathChecked(sender As Object, e As RoutedEventArgs)
            Try
                Dim btn As RadioButton = TryCast(sender, RadioButton)

                If btn.IsNotNull AndAlso btn.IsChecked AndAlso
                    ViewModel.TableType <> TableTypeEnum.Database Then
                    ViewModel.TableType = TableTypeEnum.Database
                    ViewModel.RefreshTableData()

                    SelectDBPath = True
                    If lvTables.SelectionMode <> SelectionMode.Single Then
                        SelectMode = True
                    End If

                    If SelectDBPath Then
                        LvTablesSelection()
                    End If

                End If
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Runs on Closing and is also called directly on double click; the position is stored only
        ''' for non-import/export windows without the file-selection title and with SaveWinSize set.
        ''' </summary>
        Private Sub MeClose() Handles Me.Closing
            If Not ImportExport AndAlso
               Title <> ConstFileSelect AndAlso
               SaveWinSize = True Then

                Helper.SaveWindowStartupLocation(Me)
            End If
        End Sub

        ''' <summary>
        ''' Switches to the file source, reloads directory data and refreshes the list, then sorts
        ''' by Name ascending when any items exist; the header arrow and the stored header click
        ''' state are not updated by this sort.
        ''' </summary>
        Private Sub BtnFilePathChecked(sender As Object, e As RoutedEventArgs)
            Try
                Dim btn As RadioButton = TryCast(sender, RadioButton)

                If btn.IsNotNull AndAlso btn.IsChecked Then
                    ViewModel.TableType = TableTypeEnum.File
                    ViewModel.RefreshDirectoryData()
                    LvTables.Items.Refresh()
                    If LvTables.Items.Count > 0 Then
                        Sort("Name", System.ComponentModel.ListSortDirection.Ascending)
                    End If
                End If
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Central preselection with three mutually exclusive cases, all keeping the view model's
        ''' SelectedItem equal to the list's. For files with SelectMode off, it selects the item
        ''' named like the initial table's file name without extension. For a database with
        ''' SelectMode on, it bulk-selects. For a database with SelectMode off, it selects the item
        ''' named like the initial table's display name.
        ''' </summary>
        Private Sub LvTablesSelection()
            Dim lstBox As ListView = lvTables

            If SelectMode = False AndAlso
               SelectDBPath = False AndAlso
               lstBox IsNot Nothing AndAlso
               InitialTable.IsNotNull Then
                Dim itmToSelect As TableItem = TryCast(lstBox.SelectedItem, TableItem)
                ' The file case changes the selection only while something is selected; with
                ' nothing selected it clears it. For example, initial file "orders.xlsx" makes the
                ' item named "orders" the selection.
                If itmToSelect IsNot Nothing Then
                    Dim strTable As String = Path.GetFileNameWithoutExtension(InitialTable.FileName)

                    Dim firstItem = lstBox.Items.Cast(Of Object) _
                              .Where(Function(item) CType(item, TableItem).Name = strTable) _
                              .Select(Function(item) CType(item, TableItem)) _
                              .FirstOrDefault

                    If firstItem.IsNotNull Then
                        lstBox.SelectedItem = firstItem
                        ViewModel.SelectedItem = firstItem
                    Else
                        lstBox.SelectedItem = Nothing
                        ViewModel.SelectedItem = Nothing
                    End If

                Else
                    lstBox.SelectedItem = Nothing
                    ViewModel.SelectedItem = Nothing
                End If
            End If

            If SelectDBPath And SelectMode Then
                Dim lstBox1 As ListView = lvTables
                ' Nothing is selected until the item containers exist; later calls from Loaded or
                ' the combo box handlers apply the selection.
                If lstBox1.ItemContainerGenerator.Status = Primitives.GeneratorStatus.ContainersGenerated Then
                    If ViewModel.TableData.Count > 0 Then
                        If lstBox1.SelectedItems.Count > 0 Then
                            lstBox1.SelectedItems.Clear()
                        End If

                        Using ds As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                            If InitialTable IsNot Nothing Then
                                Dim initialGroup As Group = ds.GetGroup(InitialTable.Group.GroupID)
                                initialGroup.Table.LazyLoad

                                Dim ExistTable As New List(Of String)

                                For Each tbl As Table In initialGroup.Table.OrderBy(Function(t) t.Order).ThenBy(Function(t) t.DisplayName).Select(Function(t) t)
                                    ' Here only display names are compared, unlike the tree
                                    ' handler, which prefers file names without extension.
                                    ExistTable.Add(tbl.DisplayName)
                                Next

                                Dim ItemList = lstBox1.Items.Cast(Of Object).Select(Function(item As Object) CType(item, TableItem)).ToList

                                For Each listItem In ItemList
                                    Dim _exist As Boolean = False

                                    For Each tbl As String In ExistTable
                                        If listItem.Name.IsEqual(tbl, True) Then
                                            _exist = True
                                            Exit For
                                        End If
                                    Next

                                    If Not _exist Then
                                        lstBox1.SelectedItems.Add(listItem)
                                    End If
                                Next
                            Else
                                Dim itmList = lstBox1.Items.Cast(Of Object).Select(Function(item As Object) CType(item, TableItem)).ToList

                                For Each itm In itmList
                                    lstBox1.SelectedItems.Add(itm)
                                Next
                            End If

                            ViewModel.SelectedItems = lstBox1.SelectedItems.Cast(Of Object).Select(Function(item As Object) CType(item, TableItem)).ToList

                            ' Count is not set here; the selection changes above raise
                            ' SelectionChanged, and ListView_SelectionChanged updates it.
                            ViewModel.SelectedItem = lstBox1.SelectedItem
                        End Using
                    End If
                End If
            ElseIf SelectDBPath AndAlso Not SelectMode Then
                If InitialTable IsNot Nothing Then
                    Dim firstitm = lvTables.Items.Cast(Of Object) _
                              .Where(Function(item As Object) CType(item, TableItem).Name = InitialTable.DisplayName) _
                              .Select(Function(item As Object) CType(item, TableItem)) _
                              .FirstOrDefault
                    If firstitm.IsNotNull Then
                        lstBox.SelectedItem = firstitm
                        ViewModel.SelectedItem = firstitm
                    Else
                        lstBox.SelectedItem = Nothing
                        ViewModel.SelectedItem = Nothing
                    End If
                Else
                    lstBox.SelectedItem = Nothing
                    ViewModel.SelectedItem = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' Re-applies the preselection whenever the database combo box gains focus while the
        ''' database source is active.
        ''' </summary>
        Private Sub CboDBFocus(sender As Object, e As EventArgs) Handles cboDB.GotFocus
            If SelectDBPath = True Then
                LvTablesSelection()
            End If
        End Sub

        ''' <summary>
        ''' In database or single-target mode the preselection is applied on load; otherwise any
        ''' selection already made, such as by the tree handler, is copied into the view model.
        ''' </summary>
        Private Sub LvTables_Loaded(sender As Object, e As RoutedEventArgs) Handles LvTables.Loaded
            If SelectDBPath = True Or SelectMode = False Then
                LvTablesSelection()
            Else
                Dim lstBox As ListView = lvTables
                ViewModel.SelectedItems = lstBox.SelectedItems.Cast(Of Object).Select(Function(item As Object) CType(item, TableItem)).ToList

                ViewModel.Count = lstBox.SelectedItems.Count
                ViewModel.SelectedItem = lstBox.SelectedItem
            End If
        End Sub

        ''' <summary>
        ''' A double click outside Edit mode confirms the dialog only when the clicked element's
        ''' visual parent is a row (ListViewItem or GridViewRowPresenter) and an item is selected;
        ''' clicks on headers, scrollbars or empty space do nothing.
        ''' </summary>
        Private Sub Lvtables_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles LvTables.MouseDoubleClick
            If Mode <> TableBrowserMode.Edit Then
                Dim selItem = lvTables.SelectedItem
                Dim depObject As DependencyObject = VisualTreeHelper.GetParent(CType(e.OriginalSource, DependencyObject))
                Dim sourceType As Type = depObject.[GetType]()

                If sourceType Is GetType(ListViewItem) OrElse sourceType Is GetType(GridViewRowPresenter) Then

                    If selItem IsNot Nothing Then
                        ' double click on item
                        DialogResult = True
                        MeClose()
                    End If
                Else
                    ' double click outside of items
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raised by the view model with ByRef arguments: the FilePathWindow edits pathItem, and
        ''' result carries back the dialog's outcome, True only when the dialog returned True.
        ''' </summary>
        Private Sub ViewModel_OpenDialog(ByRef pathItem As FilePathVI, ByRef result As Boolean)
            Dim dlg As New FilePathWindow(pathItem) With {.Owner = Me}
            result = dlg.ShowDialog.Value
        End Sub

        ''' <summary>
        ''' A different database path changes the listed tables, so the preselection is applied
        ''' again while the database source is active.
        ''' </summary>
        Private Sub CboDB_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboDB.SelectionChanged
            If SelectDBPath = True Then
                LvTablesSelection()
            End If
        End Sub

        ''' <summary>
        ''' In single-target mode a filter change re-applies the preselection; otherwise the list
        ''' items are only refreshed, leaving the bulk selection as it is.
        ''' </summary>
        Private Sub CboFilefilter_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboFilefilter.SelectionChanged
            If SelectMode = False Then
                LvTablesSelection()
            Else
                lvTables.Items.Refresh()
            End If
        End Sub

#End Region

    End Class
End Namespace
