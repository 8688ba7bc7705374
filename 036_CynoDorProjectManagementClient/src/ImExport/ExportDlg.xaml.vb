' Dialog window for exporting a group with given export settings, either to a local directory or
' to a cloud tree item. Both data constructors chain to the parameterless one, which loads the
' designer layout and points the help button at the application's help files. They then build an
' ExportDlgVM, bind it as DataContext and listen for its OpenDialog event, which this window
' answers by showing a modal ExportFilterDlg. OK marks the dialog result as confirmed, lets the
' view model confirm and closes.
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports CynoDor.Project.Management.Client.ImExport.ViewModel
Imports CynoDor.Project.ManagementData

Namespace ImExport
''' <summary>
''' Interaction logic for ExportDlg.xaml
''' </summary>
Partial Public Class ExportDlg
    Inherits Window

#Region " Contruction / Destruction "

    Public Sub New()
        ' This call is required by the designer.
        Me.InitializeComponent()

        Me.btnHelp.HelpDirectory = ApplicationInfo.GetInfo().HelpDirectory
        Me.btnHelp.Version = ApplicationInfo.GetInfo().HelpVersion
    End Sub

    Public Sub New(ByVal group As Group, ByVal settings As ExportSettings, ByVal pathLocal As IO.DirectoryInfo)
        ' This call is required by the designer.
        Me.New()

        ' The local path is passed and the cloud target left Nothing, so the view model knows the
        ' export goes to a directory.
        Me.ViewModel = New ExportDlgVM(group, settings, pathLocal, Nothing)
        Me.DataContext = Me.ViewModel
        AddHandler _ViewModel.OpenDialog, AddressOf viewModel_OpenDialog

    End Sub

    Public Sub New(ByVal group As Group, ByVal settings As ExportSettings, ByVal pathFtp As CloudTreeViewItemModelBase)
        ' This call is required by the designer.
        Me.New()

        ' Mirror of the local overload: the cloud item is passed and the directory left Nothing.
        Me.ViewModel = New ExportDlgVM(group, settings, Nothing, pathFtp)
        Me.DataContext = Me.ViewModel
        AddHandler _ViewModel.OpenDialog, AddressOf viewModel_OpenDialog

    End Sub


#End Region ' Contruction / Destruction

#Region " Properties "

    Dim _ViewModel As ExportDlgVM
    Private Property ViewModel As ExportDlgVM
        Get

            Return _ViewModel
        End Get
        Set(value As ExportDlgVM)
            _ViewModel = value
        End Set
    End Property

#End Region ' Properties

#Region " Event Handler "

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        ' Set before closing so a caller of ShowDialog receives True and can tell confirmation
        ' from cancellation.
        Me.DialogResult = True
        Me.ViewModel.Confirm()
        Me.Close()
    End Sub

    Private Sub viewModel_OpenDialog(ByRef filter As ExportDataFileFilter, ByRef result As Boolean)
        ' The filter is passed by reference to the filter dialog; owning it by this window keeps
        ' it modal above the export dialog.
        Dim dlg = New ExportFilterDlg(filter)
        dlg.Owner = Me
        dlg.ShowDialog()
    End Sub
#End Region ' Event Handler


End Class
End Namespace
