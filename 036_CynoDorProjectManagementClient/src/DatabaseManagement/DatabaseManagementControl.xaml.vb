' User control that hosts a database link element and its own view model, exposing a CheckType
' dependency property that is forwarded to the inner cntDbLink element whenever it changes. The
' view model is created on first access, which also subscribes to its DatabaseCreated event so the
' control can re-raise it to its host. The constructor triggers that creation by assigning the
' view model as DataContext.
Imports System.Windows
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Project.ManagementData

Namespace DatabaseManagement
Partial Public Class DatabaseManagementControl
    Public Event DatabaseCreated()

    Public Shared ReadOnly CheckTypeProperty As DependencyProperty =
        DependencyProperty.Register("CheckType", GetType(CheckButtonMode), GetType(DatabaseManagementControl),
        New PropertyMetadata(CheckButtonMode.Select, AddressOf CheckTypePropertyChanged))

    Public Property CheckType As CheckButtonMode
        Get
            Return GetValue(CheckTypeProperty)
        End Get
        Set(value As CheckButtonMode)
            SetValue(CheckTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Static because property metadata callbacks are shared; WPF passes the owning control as
    ''' sender, so the cast recovers the instance whose value changed.
    ''' </summary>
    Private Shared Sub CheckTypePropertyChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim obj As DatabaseManagementControl = sender
        obj.CheckType_Changed(sender, e)
    End Sub

    Private WithEvents _viewModel As DatabaseManagementControlVM
    Public ReadOnly Property ViewModel As DatabaseManagementControlVM
        Get
            If (_viewModel.IsNull()) Then
                _viewModel = New DatabaseManagementControlVM()

                ' Subscribed only inside the creation branch, so the handler is attached once per
                ' view model instance.
                AddHandler _viewModel.DatabaseCreated, AddressOf ViewModel_DatabaseCreated
            End If

            Return _viewModel
        End Get
    End Property

    Public Property AllowDbCreation As Boolean
        Get
            ' Reading the ViewModel property creates the view model if needed, so this reflects
            ' its CreateDb flag.
            Return Not ViewModel.IsNull() AndAlso ViewModel.CreateDb
        End Get
        Set(value As Boolean)
            If (ViewModel.IsNotNull()) Then ViewModel.CreateDb = value
        End Set
    End Property

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        DataContext = ViewModel
    End Sub

    Private Sub CheckType_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)
        cntDbLink.CheckType = CheckType
    End Sub

    Private Sub ViewModel_DatabaseCreated()
        RaiseEvent DatabaseCreated()
    End Sub
End Class
End Namespace
