Imports System.ComponentModel
Imports System.Windows
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel

Namespace DatabaseManagement
   ''' <summary>
   ''' Interaktionslogik für DatabaseManagementControl.xaml
   ''' </summary>
   Public Class DatabaseManagementControl
      Implements INotifyPropertyChanged

      Public Event DatabaseCreated()
      Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Fields"
      Private _backupParent As Boolean
      Private Property ___viewModel As DatabaseManagementControlVM
#End Region

      ''' <summary>
      ''' The view model handler is wired here as well as in the _viewModel setter that the
      ''' ViewModel getter calls on first use.
      ''' </summary>
      Public Sub New()
         ' Dieser Aufruf ist für den Designer erforderlich.
         InitializeComponent()

         AddHandler ViewModel.PropertyChanged, AddressOf Me.ViewmodelPropertyChanged
         BackupParent = True
      End Sub

#Region "Properties"
      ''' <summary>
      ''' Reading or writing this creates the view model if it does not exist yet.
      ''' </summary>
      Public Property AllowDbCreation As Boolean
         Get
            Return ViewModel.AllowDbCreation
         End Get
         Set(ByVal value As Boolean)
            ViewModel.AllowDbCreation = value
         End Set
      End Property

      Private Property _viewModel As DatabaseManagementControlVM
         Get
            Return Me.___viewModel
         End Get
         Set(value As DatabaseManagementControlVM)
            ' The old handler must be removed before the field is reassigned, because ViewModel
            ' still returns the old instance at this point.
            If (Not (Me.___viewModel) Is Nothing) Then
               RemoveHandler ViewModel.PropertyChanged, AddressOf Me.ViewmodelPropertyChanged
            End If
            Me.___viewModel = value
            If (Not (Me.___viewModel) Is Nothing) Then
               AddHandler ViewModel.PropertyChanged, AddressOf Me.ViewmodelPropertyChanged
            End If

         End Set
      End Property

      ''' <summary>
      ''' Created lazily on first access, so it never returns Nothing.
      ''' </summary>
      Public ReadOnly Property ViewModel As DatabaseManagementControlVM
         Get
            If _viewModel Is Nothing Then
               _viewModel = New DatabaseManagementControlVM()
            End If
            Return _viewModel
         End Get
      End Property
#End Region


#Region "Private Methods and Event Handler"

      Private Sub ViewmodelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
         Select Case e.PropertyName
            Case "IsChecked"

            Case Else
               'nada macchen
         End Select
      End Sub

#End Region

      ''' <summary>
      ''' The routed event args are passed on as the command parameter.
      ''' </summary>
      Private Sub OnOkCommand(obj As Object, e As RoutedEventArgs)
         ViewModel.OkCommand.Execute(e)
      End Sub
      Private Sub CheckBox_Checked(sender As Object, e As RoutedEventArgs)

      End Sub
   End Class
End Namespace
