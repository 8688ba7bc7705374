' A dialog window that builds a TileServiceVM for a MapInfo Application, binds to it and closes
' when the view model raises CloseDialog. MGis must be assigned before ViewModel is first read,
' because the getter creates the view model from MGis only once.
Imports CynoDor.Gis.MapInfo

''' <summary>
''' Interaktionslogik für TileServiceWindow.xaml
''' </summary>
Public Class TileServiceWindow

#Region "Private Variables"
    Private _viewModel As ViewModel.TileServiceVM
#End Region

#Region "Properties"
    Public Property MGis As Application
    Private ReadOnly Property ViewModel As ViewModel.TileServiceVM
        Get
            ' Created on first access only, so the handler is attached once and later changes to
            ' MGis do not reach this view model.
            If _viewModel.IsNull Then
                _viewModel = New ViewModel.TileServiceVM(MGis)
                AddHandler _viewModel.CloseDialog, AddressOf CloseDialog
            End If
            Return _viewModel
        End Get
    End Property
#End Region

    Public Sub New(ByVal migis As Application)

        ' The outer Try/Finally writes the END trace even when InitializeComponent throws. Errors
        ' after it are shown through Fehler.Message.Show instead of propagating.
        Try
            Globals.Info.Debug.Write("BEGIN", "TileServiceWindow New")

            ' This call is required by the designer.
            InitializeComponent()

            Try

                ' Add any initialization after the InitializeComponent() call.
                btnHelp.HelpDirectory = Globals.Info.HelpDirectory
                btnHelp.Version = Globals.Info.HelpVersion

                MGis = migis
                DataContext = ViewModel
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        Finally
            Globals.Info.Debug.Write("END", "TileServiceWindow New")
        End Try
    End Sub

#Region "ViewModelAccess"
    Private Sub CloseDialog(dlgOK As Boolean)
        ' Setting DialogResult closes the window when it was opened with ShowDialog.
        DialogResult = dlgOK
    End Sub
#End Region

End Class
