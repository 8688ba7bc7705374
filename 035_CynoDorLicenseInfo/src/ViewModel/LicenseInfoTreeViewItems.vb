Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.ManagementData

Namespace ViewModel
''' <summary>
''' Base of the licence monitor's tree nodes. A node rebuilds its children from its licence log
''' entries in UpdateChildren.
''' </summary>
Public MustInherit Class LicenseInfoTreeViewModelBase
    Inherits TreeViewItemViewModel

    Protected Sub New()
        MyBase.New(Nothing, False)
    End Sub

    Public MustOverride Sub UpdateChildren(treeViewItemList As List(Of LicenseInfoTreeViewModelBase))
End Class

''' <summary>
''' Groups the licences in use by one user; one LicenseTreeViewItem per log entry.
''' </summary>
Public Class LicenseUserTreeViewItem
    Inherits LicenseInfoTreeViewModelBase

    Public Sub New(user As User, licenseLogList As List(Of LicenseLog))
        Me.User = user
        Me.LicenseLogList = licenseLogList
    End Sub

    Public ReadOnly Property User As User

    Public ReadOnly Property Name As String
        Get
            Return User.Name
        End Get
    End Property

    Private _licenseLogList As List(Of LicenseLog)
    ''' <summary>
    ''' Setting the list rebuilds the children, so a refreshed node shows the current entries.
    ''' </summary>
    Public Property LicenseLogList As List(Of LicenseLog)
        Get
            Return _licenseLogList
        End Get
        Set(value As List(Of LicenseLog))
            _licenseLogList = value
            UpdateChildren(Children.OfType(Of LicenseInfoTreeViewModelBase).ToList)
        End Set
    End Property

    Public Overrides Sub UpdateChildren(treeViewItemList As List(Of LicenseInfoTreeViewModelBase))
        Children.Clear()
        For Each licLog In LicenseLogList
            Children.Add(New LicenseTreeViewItem(licLog) With {.ChooseAppl = False})
        Next
        RaisePropertyChanged("Children")
    End Sub
End Class

''' <summary>
''' Groups the licences in use of one application; its children name user and computer.
''' </summary>
Public Class ApplicationTreeViewItem
    Inherits LicenseInfoTreeViewModelBase

    Public Sub New(application As String, licenseLogList As List(Of LicenseLog))
        Me.Application = application
        Me.LicenseLogList = licenseLogList
    End Sub

    Public ReadOnly Property Application As String

    Private _licenseLogList As List(Of LicenseLog)
    Public Property LicenseLogList As List(Of LicenseLog)
        Get
            Return _licenseLogList
        End Get
        Set(value As List(Of LicenseLog))
            _licenseLogList = value
            UpdateChildren(Children.OfType(Of LicenseInfoTreeViewModelBase).ToList)
        End Set
    End Property

    Public Overrides Sub UpdateChildren(treeViewItemList As List(Of LicenseInfoTreeViewModelBase))
        Children.Clear()
        For Each licLog In LicenseLogList
            Children.Add(New LicenseTreeViewItem(licLog) With {.ChooseAppl = True})
        Next
        RaisePropertyChanged("Children")
    End Sub
End Class
End Namespace
