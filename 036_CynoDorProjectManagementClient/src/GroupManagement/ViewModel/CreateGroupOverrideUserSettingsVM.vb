' Holds the fields of a form for overriding user settings in a group: the user list, the chosen
' user, a description, and application and configuration file names. The file-name setters
' delegate to helpers on `GroupVM`, which receive both the new and the previous value and return
' the value to store. `ApplicationEnabled` is computed from `Configuration`, so `GroupVM` must be
' assigned before either setter or that property is used.
Imports System.ComponentModel
Imports System.Windows
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.SharedUI.Localisation
Namespace GroupManagement.ViewModel
Public Class CreateGroupOverrideUserSettingsVM
    Inherits CynoDor.SharedUI.ViewModel.ViewModelBase

#Region "Properties"

    Public Property UserList As List(Of ManagementData.User)

    Public Property User As ManagementData.User

    Public Property Description As String

    Private _application As String
    Public Property Application As String
        Get
            Return _application
        End Get
        Set(value As String)
            ' The stored value is whatever the helper returns from the new and current values, not
            ' necessarily `value` itself.
            _application = GroupVM.SetApplicationFileName(value, _application)
            RaisePropertyChanged("Application")
        End Set
    End Property

    Private _configuration As String
    Public Property Configuration As String
        Get
            Return _configuration
        End Get
        Set(value As String)
            _configuration = GroupVM.SetConfigFileName(value, _configuration)
            RaisePropertyChanged("Configuration")
            ' Raised here because `ApplicationEnabled` depends on `Configuration` and has no
            ' setter of its own to notify.
            RaisePropertyChanged("ApplicationEnabled")
        End Set
    End Property

    Public Property GroupVM As GroupTreeViewItem

    Public ReadOnly Property ApplicationEnabled As Boolean
        Get
            Return GroupVM.SetApplicationEnabled(Configuration)
        End Get
    End Property

#End Region

End Class
End Namespace
