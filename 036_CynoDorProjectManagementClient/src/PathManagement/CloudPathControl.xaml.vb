' User control for a list of cloud paths whose DataContext is a CloudPathControlVM, created
' lazily. The view model raises OpenDialog when it needs the user to edit an item. The control
' answers by opening a CloudPathWindow for that item, owned by the enclosing window, and passes
' the dialog result back through the ByRef parameter. A double click on a selected grid row runs
' the view model's edit command.
Option Explicit On
Option Strict On

Imports System
Imports System.Windows

Imports CynoDor.Project.Management.Client.PathManagement.ViewModel

Namespace PathManagement
Partial Public Class CloudPathControl
    Inherits BaseManagementControl

#Region "Ctr."

    ''' <summary>
    '''Konstrunctor 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        InitializeComponent()

        Try
            ' Reading ViewModel creates the view model and subscribes to OpenDialog on first
            ' access.
            Me.DataContext = Me.ViewModel
        Catch ex As exception
            Fehler.Message.Show(ex)
        End Try

    End Sub


#End Region

#Region "Properties"

    '''' <summary>
    '''' View Model 
    '''' </summary>
    '''' <remarks></remarks>
    Private WithEvents _viewModel As ViewModel.CloudPathControlVM

    ''' <summary>
    ''' Gets Viewmodel
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewModel() As ViewModel.CloudPathControlVM

        Get

            ' First use
            If _viewModel Is Nothing Then
                _viewModel = New ViewModel.CloudPathControlVM()
                ' The handler is attached only at creation, so later reads of ViewModel do not add
                ' it twice.
                AddHandler _viewModel.OpenDialog, AddressOf viewModel_OpenDialog

            End If

            ' Ress
            Return _viewModel

        End Get
    End Property

    ''' <summary>
    ''' View initialisiert die Window für Edit
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="result"></param>
    Private Sub viewModel_OpenDialog(ByRef path As ViewModel.CloudPathVI, ByRef result As Boolean)

        'Update view
        Dim win As New CloudPathWindow(path)

        ' Walks up the logical parents until a Window is found, to use as the dialog owner. The
        ' control must sit inside a window, because a missing parent makes el Nothing and the next
        ' el.Parent call throws.
        Dim el As FrameworkElement = CType(Me.Parent, FrameworkElement)
        Do Until TypeOf (el) Is Window
            el = CType(el.Parent, FrameworkElement)
        Loop

        win.Owner = CType(el, Window)

        ' ShowDialog blocks until the dialog closes, and its True or False is written back to the
        ' view model through result.
        result = win.ShowDialog().Value

    End Sub

#Region "Bearbeiten"

    ''' <summary>
    ''' Edit
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Viewitem_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim item As System.Windows.Controls.DataGridRow = TryCast(sender, System.Windows.Controls.DataGridRow)

        ' Double clicks on rows that are not selected are ignored, so the edit command acts on the
        ' current selection.
        If item IsNot Nothing AndAlso item.IsSelected Then
            Me.ViewModel.ExecuteEditCloudPathCommand()
        End If

    End Sub


#End Region

#End Region

End Class
End Namespace
