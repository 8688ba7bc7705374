Imports System.ComponentModel
Imports System.Linq.Expressions
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Shared

Namespace Settings.ViewModel
Public Class CustomerSettingsControlVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Not cached and raises no change notice: each read returns the customer the shared
    ''' application info holds at that moment.
    ''' </summary>
    Public ReadOnly Property Customer As Customer
        Get
            Return ApplicationInfo.GetInfo().Customer
        End Get

    End Property
End Class
End Namespace
