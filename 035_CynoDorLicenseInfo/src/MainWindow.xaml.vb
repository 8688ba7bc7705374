' Shows license information in a window that refreshes itself every two seconds. The constructor
' sets up help, binds the lazily created view model and starts a DispatcherTimer. Each tick, like
' a change of the radio options, runs RefreshDialog, which cleans up the license log, picks the
' application or user view from the radio state and reloads the view model.
Imports CynoDor.Project.Management.Shared.License
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports CynoDor.LicenseInfo.ViewModel
Imports CynoDor.LicenseInfo.Fehler
Imports CynoDor.SharedUI.ViewModel

''' <summary>
''' Interaktionslogik für MainWindow.xaml
''' </summary>
Public Class MainWindow
    Private _timer As DispatcherTimer
    Private _viewModel As LicenseInfoViewModel
    Private _countErrors As Integer

    Public Sub New()
        InitializeComponent()
        Try
            BtnHelp.HelpDirectory = ApplicationInfo.GetInfo().HelpDirectory
            BtnHelp.Version = ApplicationInfo.GetInfo().HelpVersion
            Me.DataContext = LicViewModel
            chkAppl.IsChecked = True

            ' create a DispatcherTimer
            _timer = New DispatcherTimer With {
                    .Interval = TimeSpan.FromSeconds(2)
                    }

            ' we will define the Tick method later
            AddHandler _timer.Tick, AddressOf TickMe
            _timer.Start()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Created on first use, so the DataContext and every refresh share one view model instance.
    ''' </summary>
    Private ReadOnly Property LicViewModel As LicenseInfoViewModel
        Get
            If _viewModel Is Nothing Then
                _viewModel = New LicenseInfoViewModel
            End If
            Return _viewModel
        End Get
    End Property

    Private Sub RadioButtonChecked(sender As Object, e As Windows.RoutedEventArgs)
        RefreshDialog()
    End Sub

    Private Sub RefreshDialog()
        LicenseBL.CleanUpLicenseLog()
        Dim treeViewItems As New List(Of TreeViewItemViewModel)
        If trvLicense.Items.Count > 0 Then
            treeViewItems.AddRange(trvLicense.Items.Cast(Of Object).Select(Function(ti) CType(ti, TreeViewItemViewModel)))
        End If

        ' An unchecked or undefined (Nothing) state gives False here and so selects the user view.
        If chkAppl.IsChecked.GetValueOrDefault Then
            LicViewModel.CurrentViewVal = CurrentView.Application
        Else
            LicViewModel.CurrentViewVal = CurrentView.User
        End If

        LicViewModel.RefreshLic()
    End Sub

    ''' <summary>
    ''' An InvalidOperationException is only logged, and the counter is not reset after a successful
    ''' tick. The eleventh such error, across any ticks, is shown and counting restarts at zero. Any
    ''' other exception is shown on every tick it occurs.
    ''' </summary>
    Private Sub TickMe(ByVal sender As Object, ByVal e As EventArgs)
        Try
            RefreshDialog()
        Catch ex As InvalidOperationException
            Protocol.Write(ex)
            _countErrors += 1
            If _countErrors > 10 Then
                Message.Show(ex)
                _countErrors = 0
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub
End Class
