' Code-behind for a dialog whose public properties all forward to one lazily created view model,
' which is also the data context for bindings. Callers set the group, the user list and the text
' fields before showing the dialog, then read them back afterwards. Setting the user list also
' sorts it by name and picks the initial user.
Imports System.Windows
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports CynoDor.Project.ManagementData

Namespace GroupManagement
Public Class CreateGroupOverrideUserSettingsDLG

    Private _viewModel As CreateGroupOverrideUserSettingsVM
   
    ''' <summary>
    ''' Reading ViewModel here creates the instance, so bindings and property setters share the same
    ''' object.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        DataContext = ViewModel
    End Sub

    Public ReadOnly Property ViewModel As CreateGroupOverrideUserSettingsVM
        Get

            If _viewModel Is Nothing Then
                _viewModel = New CreateGroupOverrideUserSettingsVM
            End If
            Return _viewModel
        End Get
    End Property


    Public WriteOnly Property GroupVM As GroupTreeViewItem
        Set(value As GroupTreeViewItem)
            ViewModel.GroupVM = value
        End Set
    End Property

    Public WriteOnly Property UserList As List(Of User)
        Set(value As List(Of User))
            ViewModel.UserList = value.OrderBy(Function(u) u.Name).ToList
            ' SelectedUser reads ViewModel.User, so a user set earlier is swapped for the instance
            ' in the new list with the same UserID; if none matches, the earlier object stays.
            If SelectedUser IsNot Nothing Then

                For index = 0 To value.Count - 1
                    If SelectedUser.UserID = value(index).UserID Then
                        ViewModel.User = value(index)
                    End If
                Next
            Else
                ' Takes the first item of the unsorted input; an empty list throws here.
                ViewModel.User = value(0)
            End If
        End Set
    End Property
    Public Property User As User
        Set(value As User)
            ViewModel.User = value
        End Set
        Get
            Return ViewModel.User
        End Get
    End Property
    ''' <summary>
    ''' Same storage as User.
    ''' </summary>
    Public Property SelectedUser As User
        Set(value As User)
            ViewModel.User = value
        End Set
        Get
            Return ViewModel.User
        End Get
    End Property

    Public Property Description As String
        Set(value As String)
            ViewModel.Description = value
        End Set
        Get
            Return ViewModel.Description
        End Get
    End Property
    Public Property Application As String
        Set(value As String)
            ViewModel.Application = value
        End Set
        Get
            Return ViewModel.Application
        End Get
    End Property

    Public Property Configuration As String
        Set(value As String)
            ViewModel.Configuration = value
        End Set
        Get
            Return ViewModel.Configuration
        End Get
    End Property

    ''' <summary>
    ''' A True DialogResult lets the ShowDialog caller know the entries were confirmed.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = True
        Close()
    End Sub
End Class
End Namespace
