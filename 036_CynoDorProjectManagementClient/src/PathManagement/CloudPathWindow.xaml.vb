Option Explicit On
Option Strict On

Imports System
Imports System.Windows

Imports CynoDor.Project.Management.Client.PathManagement.ViewModel

Namespace PathManagement
Partial Public Class CloudPathWindow


#Region "Properties"

    Private _viewModel As ViewModel.CloudPathWindowVM

#End Region

#Region "Construct"

    Public Sub New()

        InitializeComponent()

        ' _viewModel is still Nothing here. The item constructor sets the DataContext again.
        Me.DataContext = Me.ViewModel
        AddHandler Me.Closed, AddressOf Window_Closed

    End Sub

    ''' <summary>
    ''' Aufbauen der View
    ''' </summary>
    '''<param name="item"></param>
    Public Sub New(item As CloudPathVI)

        ' Runs InitializeComponent and attaches the Closed handler before the view model exists.
        Me.New()

        'View model erstellen and setzen
        _viewModel = New ViewModel.CloudPathWindowVM(item)
        Me.DataContext = _viewModel

        'Event von deem model , wenn ok geklickt CLose befehlt
        AddHandler _viewModel.CloseDialog, AddressOf MyModel_CloseDialog

    End Sub

#End Region

#Region "Methoden"

    Public ReadOnly Property ViewModel() As ViewModel.CloudPathWindowVM
        Get
            Return _viewModel
        End Get

    End Property

    ''' <summary>
    ''' view Esigneschaft
    ''' </summary>
    ''' <param name="dlgOK"></param>
    Private Sub MyModel_CloseDialog(ByVal dlgOK As Boolean)

        ' Setting DialogResult closes the modal window, which then raises Closed.
        Me.DialogResult = New Boolean?(dlgOK)

    End Sub

    ''' <summary>
    ''' schließt alle Verbindungen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Window_Closed(sender As System.Object, e As System.EventArgs)

        ' Assumes the window was built with an item. Otherwise ViewModel is Nothing.
        Me.ViewModel.Dispose()

    End Sub

#End Region

End Class
End Namespace
