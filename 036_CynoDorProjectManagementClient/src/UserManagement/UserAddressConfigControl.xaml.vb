' Shows one address configuration entry of a user. The AddressItemID dependency property picks the
' entry, and each change of it makes the view model reload that entry. The same lazily created
' view model serves as the DataContext that the XAML binds to.
Imports System.Windows
Imports System.Windows.Data
Imports CynoDor.Project.Management.Client.UserManagement.ViewModel
Imports CynoDor.Project.ManagementData.Context

Namespace UserManagement
    Public Class UserAddressConfigControl

        Private mViewModel As UserAddressConfigControlVM

        Public Sub New()
            InitializeComponent()
            Me.DataContext = Me.ViewModel
        End Sub

        ''' <summary>
        ''' Created on first read, so the constructor's DataContext and the change callback work on
        ''' the same instance.
        ''' </summary>
        Public ReadOnly Property ViewModel() As UserAddressConfigControlVM
            Get
                If mViewModel Is Nothing Then
                    mViewModel = New UserAddressConfigControlVM()
                End If

                Return mViewModel
            End Get
        End Property

        ''' <summary>
        ''' Defaults to 0, binds two-way by default and updates its source on every change; WPF runs
        ''' the callback only when the value really changes, so leaving it at 0 causes no reload.
        ''' </summary>
        Public Shared ReadOnly AddressItemIDProperty As DependencyProperty = DependencyProperty.Register("AddressItemID", GetType(Integer), GetType(UserAddressConfigControl),
            New FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                AddressOf OnAddressItemIDChanged, Nothing, True, UpdateSourceTrigger.PropertyChanged))

        Public Property AddressItemID As Integer
            Get
                Return CInt(GetValue(AddressItemIDProperty))
            End Get
            Set(value As Integer)
                SetValue(AddressItemIDProperty, value)
            End Set
        End Property


        ''' <summary>
        ''' A shared static callback, so the sender is cast back to reach the view model of the
        ''' control whose ID changed.
        ''' </summary>
        Private Shared Sub OnAddressItemIDChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim theControl = TryCast(d, UserAddressConfigControl)
            If theControl Is Nothing Then Return

            theControl.ViewModel.ReloadAddressConfigItem(theControl.AddressItemID)

        End Sub

    End Class
End Namespace
