' Runs the login dialog around a LoginWindowManagementVM, which the window creates once and
' subscribes to for user changes. The constructor configures the help button, binds the view model
' and applies the initial enabled state if a login name is already present. UserChanged then
' enables or disables the main controls from the view model's CanChangePassword. F2 opens the
' about window, and focusing a non-empty password box selects its contents. After the dialog ends,
' callers read the login name, the chosen group collection and the result from the view model
' through read-only properties.
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project2.Fehler
Imports CynoDor.Project2.ViewModel

Public Class LoginWindow
    Public Sub New()
        ' The outer Try/Finally ensures the END debug entry is written even if InitializeComponent
        ' throws. Errors raised after it are shown by the inner Catch.
        Try
            Globals.Info.Debug.Write("BEGIN", "LoginWindow New")
            ' Dieser Aufruf ist für den Designer erforderlich.
            Me.InitializeComponent()
            Try
                Me.btnHelp.HelpDirectory = Globals.Info.HelpDirectory
                Me.btnHelp.Version = Globals.Info.HelpVersion

                ' "InitializeComponent()" immer nach dem Aufruf von InitializeComponent() hinzufügen.
                Me.DataContext = Me.ViewModel

                ' When the view model starts with a login name already filled in, the enabled
                ' state is applied immediately instead of waiting for the UserChanged event.
                If Not Me.ViewModel.LoginName.IsEmpty Then
                    UserChanged()
                End If
            Catch ex As Exception
                Message.Show(ex)
            End Try
        Finally
            Globals.Info.Debug.Write("END", "LoginWindow New")
        End Try
    End Sub


    ''' <summary>
    ''' All four controls follow the one CanChangePassword flag. When it is False, even OK and
    ''' Abbrechen are disabled, so the user cannot confirm or cancel through those buttons.
    ''' </summary>
    Private Sub UserChanged()
        btnNewPassword.IsEnabled = Me.ViewModel.CanChangePassword
        cntGroupCollections.IsEnabled = Me.ViewModel.CanChangePassword
        btnOk.IsEnabled = Me.ViewModel.CanChangePassword
        btnAbbrechen.IsEnabled = Me.ViewModel.CanChangePassword
    End Sub

    Dim _viewModel As LoginWindowManagementVM
    Private ReadOnly Property ViewModel() As LoginWindowManagementVM
        Get
            If _viewModel.IsNull Then
                _viewModel = New LoginWindowManagementVM(Me)
                ' The handler is attached only inside the creation branch, so it is subscribed
                ' exactly once for the single view model instance.
                AddHandler _viewModel.UserChanged, AddressOf UserChanged
            End If

            Return _viewModel
        End Get
    End Property

    Public ReadOnly Property CynoDorAutoStartGroupCollection() As Global.CynoDor.Project.Management.Client.ViewModel.GroupCollectionVM
        Get
            Return ViewModel.SelectedLastGroupCollection
        End Get

    End Property
    ''' <summary>
    ''' This returns the view model's DialogResult, not the window's own DialogResult property.
    ''' </summary>
    Public ReadOnly Property CynoDorDialogResult As Boolean

        Get
            Return ViewModel.DialogResult
        End Get

    End Property


    Public ReadOnly Property LoginName As String
        Get
            Return ViewModel.LoginName
        End Get
    End Property


    Private Sub LoginWindowKeyDown(sender As Object, e As Windows.Input.KeyEventArgs)
        Try
            Select Case e.Key
                Case Windows.Input.Key.F2
                    MapBasicEntryPoints.ShowAboutWindow()
            End Select


        Catch ex As Exception
            Message.Show(ex)
        End Try

    End Sub

    Private Sub TxtPasswordGotKeyboardFocus(sender As Object, e As Windows.Input.KeyboardFocusChangedEventArgs) Handles pwbPassword.GotKeyboardFocus
        ' Selecting is skipped when the box is empty, since there is nothing to select.
        If pwbPassword.IsNotNull AndAlso pwbPassword.Password.IsNotEmpty Then
            ' SelectAll is deferred: a background thread waits 10 ms and then queues the call on
            ' the password box's dispatcher. The selection is therefore made on the UI thread
            ' after the focus change has been handled, not during this handler.
            Dim asyncSelectAll As Threading.Thread = New System.Threading.Thread(Sub()
                                                                                     Threading.Thread.Sleep(10)
                                                                                     pwbPassword.Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Normal, Sub()
                                                                                                                                                                         pwbPassword.SelectAll()
                                                                                                                                                                     End Sub)
                                                                                 End Sub)
            asyncSelectAll.Start()
        End If

    End Sub

End Class
