' WPF user control that imports and exports groups between a group tree, a local file tree and one
' tab per Library or Server cloud path. Drag-over and drop events from the three trees go to a
' lazily created view model. That view model raises dialog-request events, which this control
' answers by showing ExportDlg or ImportDlg modally, owned by the enclosing window. On Unloaded
' the selected tab, local entry and cloud entries are written to shared members of
' ImExportControlVM, and the constructor reads them back so a new instance restores that state.
Imports System.Collections.ObjectModel
Imports CynoDor.Project.Management.Client.Controls.FileExplorer.ViewModel
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports CynoDor.Project.Management.Client.ImExport.ViewModel
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.DragDrop
Imports System.Windows
Imports System.IO

Namespace ImExport
    Public Class ImExportControl
        Inherits BaseManagementControl

#Region "Properties"
        Private _viewModel As ImExportControlVM
        ''' <summary>
        ''' Created on first access, which is the DataContext assignment in the constructor. The
        ''' three dialog handlers are attached only at creation, so each is attached once per
        ''' instance.
        ''' </summary>
        Private ReadOnly Property ViewModel As ImExportControlVM
            Get
                If (_viewModel Is Nothing) Then
                    _viewModel = New ImExportControlVM
                    AddHandler _viewModel.OpenExportDialog, AddressOf ViewModel_OpenExportDialog
                    AddHandler _viewModel.OpenExportFtpDialog, AddressOf ViewModel_OpenExportFtpDialog
                    AddHandler _viewModel.OpenImportDialog, AddressOf ViewModel_OpenImportDialog
                End If
                Return _viewModel
            End Get
        End Property

        Public Shared ReadOnly SelectedPathProperty As DependencyProperty = DependencyProperty.Register("SelectedPath", GetType(CloudPathVI), GetType(ImExportControl), New PropertyMetadata(Nothing, AddressOf SelectedPathPropertyChanged))

        Public Property SelectedPath As CloudPathVI
            Get
                Return GetValue(SelectedPathProperty)
            End Get
            Set(ByVal value As CloudPathVI)
                SetValue(SelectedPathProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' A registered property-changed callback must be Shared, so it casts sender back to the
        ''' control and forwards to the instance handler.
        ''' </summary>
        Private Shared Sub SelectedPathPropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim control As ImExportControl = CType(sender, ImExportControl)
            control.SelectedPath_Changed(sender, e)
        End Sub

        Private _cloudPaths As ObservableCollection(Of CloudPathVI)
        Public ReadOnly Property CloudPaths As ObservableCollection(Of CloudPathVI)
            Get
                ' Cloud paths are loaded once and kept for the lifetime of this control; the tabs
                ' are built from this list.
                If _cloudPaths.IsNull Then
                    _cloudPaths = CloudPathVI.GetCloudPaths
                End If
                Return _cloudPaths
            End Get
        End Property
#End Region

#Region "Construtor"
        Public Sub New()
            ' This call is required by the designer.
            InitializeComponent()

            ' Any exception during setup or restoring is shown through Message.Show instead of
            ' leaving the constructor, so the control is still created.
            Try
                ' Add any initialization after the InitializeComponent() call.
                cntControlGrid.DataContext = ViewModel
                ' InitControl must run before restoring, because the stored index refers to tabs
                ' that it adds.
                InitControl()
                AddHandler Unloaded, AddressOf Control_Unloaded

                ' A negative stored index, which SelectedIndex gives when no tab is selected,
                ' skips all restoring, including the local tree's directory.
                If (ImExportControlVM.SelectedExplorerTab >= 0) Then
                    ' Roots are expanded only for indices 1 to Count-1, the same range
                    ' Control_Unloaded saves entries for. For example, stored 2 with 4 tabs
                    ' expands and selects tab 2, while stored 5 with 4 tabs does neither.
                    If (ImExportControlVM.SelectedExplorerTab > 0 And ImExportControlVM.SelectedExplorerTab < cntFolderTab.Items.Count) Then
                        Dim tabItem As CloudTabItem = TryCast(cntFolderTab.Items(ImExportControlVM.SelectedExplorerTab), CloudTabItem)
                        If (tabItem.IsNotNull) Then tabItem.Explorer.ViewModel.ExpandRoot()
                    End If
                    If (ImExportControlVM.SelectedExplorerTab < cntFolderTab.Items.Count) Then
                        ' Index 0 is still selected here even though its root is not expanded
                        ' above.
                        cntFolderTab.SelectedIndex = ImExportControlVM.SelectedExplorerTab
                    End If
                    ' The local tree starts in the saved entry's directory only when both the
                    ' entry and its Directory exist.
                    If (ImExportControlVM.SelectedLocalExplorerEntry.IsNotNull AndAlso ImExportControlVM.SelectedLocalExplorerEntry.Directory.IsNotNull) Then
                        cntLocalTree.InitialDirectory = ImExportControlVM.SelectedLocalExplorerEntry.Directory.FullName
                    End If
                End If
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Wires the drag-drop events of the group and local trees, then appends a CloudTabItem for
        ''' each cloud path. Cloud paths of any type other than Library or Server get no tab.
        ''' </summary>
        Private Sub InitControl()
            'Add Eventhandler for Drag&Drop
            AddHandler cntGroupTree.DoDragOver, AddressOf GroupTree_DragOver
            AddHandler cntGroupTree.DoDrop, AddressOf GroupTree_DoDrop
            AddHandler cntLocalTree.DoDragOver, AddressOf LocalTree_DoDragOver
            AddHandler cntLocalTree.DoDrop, AddressOf LocalTree_DoDrop

            'add tabitem for each cloudpath
            For Each cp In CloudPaths
                If (cp.TypeEnum = CloudPathType.Library OrElse cp.TypeEnum = CloudPathType.Server) Then
                    Dim item As New CloudTabItem
                    item.CloudPath = cp
                    item.Header = cp.Name
                    cntFolderTab.Items.Add(item)

                    AddHandler item.DoDragOver, AddressOf CloudTree_DoDragOver
                    AddHandler item.DoDrop, AddressOf CloudTree_DoDrop
                    ' Each cloud tab expands its tree root whenever it receives focus, so its
                    ' content is loaded when the user enters it.
                    AddHandler item.GotFocus, AddressOf CloudTree_GotFocus
                End If
            Next
        End Sub

        Private Sub SelectedPath_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)

        End Sub
#End Region

#Region "Events"
        ''' <summary>
        ''' Saves this instance's state into shared view-model members for the next instance's
        ''' constructor. The cloud entry list is cleared first, so it holds only entries from this
        ''' instance's tabs.
        ''' </summary>
        Private Sub Control_Unloaded(sender As Object, e As RoutedEventArgs)
            ImExportControlVM.SelectedExplorerTab = cntFolderTab.SelectedIndex
            ImExportControlVM.SelectedLocalExplorerEntry = cntLocalTree.SelectedLocalEntry
            ImExportControlVM.SelectedCloudExplorerEntries.Clear()
            '<- i -> must start at 1 to escape selected-but-not-initialized CloudTabItems
            For i = 1 To cntFolderTab.Items.Count - 1
                Dim tabItem As CloudTabItem = TryCast(cntFolderTab.Items(i), CloudTabItem)
                If (tabItem.IsNotNull) Then
                    ImExportControlVM.SelectedCloudExplorerEntries.Add(tabItem.Explorer.SelectedCloudEntry)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The drag-over and drop handlers for all three trees carry no logic. Each passes the drop
        ''' info to the view model's matching method, where the handling lives.
        ''' </summary>
        Private Sub GroupTree_DragOver(ByVal dropinfo As IDropInfo)
            Me.ViewModel.GroupTree_DragOver(dropinfo)
        End Sub

        Private Sub GroupTree_DoDrop(ByVal dropinfo As DragAndDropInfo)
            Me.ViewModel.GroupTree_Drop(dropinfo)
        End Sub

        Private Sub LocalTree_DoDragOver(ByVal dropinfo As IDropInfo)
            Me.ViewModel.LocalTree_DragOver(dropinfo)
        End Sub

        Private Sub LocalTree_DoDrop(ByVal dropinfo As IDropInfo)
            Me.ViewModel.LocalTree_Drop(dropinfo)
        End Sub


        Private Sub CloudTree_DoDragOver(ByVal dropinfo As IDropInfo)
            Me.ViewModel.CloudTree_DragOver(dropinfo)
        End Sub

        Private Sub CloudTree_DoDrop(ByVal dropinfo As IDropInfo)
            Me.ViewModel.CloudTree_Drop(dropinfo)
        End Sub

        Private Sub CloudTree_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Dim itm As CloudTabItem = TryCast(sender, CloudTabItem)
            If (itm.IsNotNull) Then
                itm.cntFileTree.ViewModel.ExpandRoot()
            End If
        End Sub

        ''' <summary>
        ''' Answers the view model's export request. settings and result are ByRef so the view model
        ''' reads the user's choices and the dialog outcome after the event returns.
        ''' </summary>
        Private Sub ViewModel_OpenExportDialog(ByVal group As Group, ByRef settings As ExportSettings,
                                               ByVal path As DirectoryInfo, ByRef result As Boolean)
            'Workaround for a WPF Tablet bug... should prevent this application & this framework version from crashing
            DisableWPFTabletSupport()
            ' Propertydlg anzeigen
            Dim frm = New ExportDlg(group, settings, path)
            ' Climbs the logical Parent chain to the hosting Window and makes it the dialog's
            ' owner, so the modal dialog stays above that window.
            Dim itm As FrameworkElement = Me.Parent
            Do Until TypeOf itm Is Window
                itm = itm.Parent
            Loop
            frm.Owner = itm
            result = frm.ShowDialog()
        End Sub
        ''' <summary>
        ''' Same as the local export dialog, but the target is a cloud tree item, which selects the
        ''' other ExportDlg constructor.
        ''' </summary>
        Private Sub ViewModel_OpenExportFtpDialog(ByVal group As Group, ByRef settings As ExportSettings,
                                                  ByVal path As CloudTreeViewItemModelBase, ByRef result As Boolean)
            'Workaround for a WPF Tablet bug... should prevent this application & this framework version from crashing
            DisableWPFTabletSupport()
            ' Propertydlg anzeigen
            Dim frm = New ExportDlg(group, settings, path)
            Dim itm As FrameworkElement = Me.Parent
            Do Until TypeOf itm Is Window
                itm = itm.Parent
            Loop
            frm.Owner = itm
            result = frm.ShowDialog()
        End Sub

        ''' <summary>
        ''' Answers the view model's import request with the importer to use. settings and result
        ''' come back to the view model through ByRef.
        ''' </summary>
        Private Sub ViewModel_OpenImportDialog(ByVal reader As Importer, ByRef settings As ImportSettings, ByRef result As Boolean)
            'Workaround for a WPF Tablet bug... should prevent this application & this framework version from crashing
            DisableWPFTabletSupport()
            ' Propertydlg anzeigen
            Dim frm As New ImportDlg(reader, settings)
            Dim itm As FrameworkElement = Me.Parent
            ' This climb also stops when a parent is Nothing, which happens when the control is
            ' not hosted in a Window.
            Do Until TypeOf itm Is Window OrElse Not itm.IsNotNull
                itm = itm.Parent
            Loop
            ' When no Window is found, the dialog is not shown and result keeps whatever value the
            ' caller passed in.
            If Not itm.IsNotNull Then
                Return
            End If

            frm.Owner = itm
            result = frm.ShowDialog()
        End Sub


        ''' <summary>
        ''' Runs before every dialog is shown. Through reflection on non-public WPF members, it
        ''' removes every tablet device from the stylus input logic.
        ''' </summary>
        Private Shared Sub DisableWPFTabletSupport()
            ' Get a collection of the tablet devices for this window.
            Dim devices As System.Windows.Input.TabletDeviceCollection = System.Windows.Input.Tablet.TabletDevices

            ' With no tablet devices present, no reflection call is made and the method does
            ' nothing.
            If devices.Count > 0 Then
                ' Get the Type of InputManager.
                Dim inputManagerType As Type = GetType(System.Windows.Input.InputManager)

                ' Call the StylusLogic property of the InputManager to 
                ' get a StylusLogic object.
                Dim stylusLogic As [Object] = inputManagerType.InvokeMember("StylusLogic", System.Reflection.BindingFlags.GetProperty Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic, Nothing, System.Windows.Input.InputManager.Current, Nothing)

                ' If the StylusLogic property yields Nothing, no device is removed.
                If stylusLogic IsNot Nothing Then
                    ' Get the type of the StylusLogic object.
                    Dim stylusLogicType As Type = stylusLogic.[GetType]()

                    ' Loop until there are no more devices to remove.
                    While devices.Count > 0
                        ' Invoke the OnTabletRemoved method to remove the device.
                        ' This method takes one parameter, the index into the
                        ' devices collection of the device to be removed.  Note
                        ' that this is always 0 because the collection will update
                        ' immediately after a device is removed.
                        stylusLogicType.InvokeMember("OnTabletRemoved", System.Reflection.BindingFlags.InvokeMethod Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic, Nothing, stylusLogic, New [Object]() {CUInt(0)})
                    End While
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
