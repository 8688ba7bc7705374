Imports System.Threading
Imports System.Windows.Threading
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.ManagementData

Namespace Archiving
Public Class NewFolderDlg
    Private WithEvents _viewModel As NewGroupDlgVM

    Public ReadOnly Property ViewModel As NewGroupDlgVM
        Get
            Return Me._viewModel
        End Get
    End Property

    ''' <summary>
    ''' Rückgabewert GroupFolder, wenn Dialog ordnungsgemäß beendet wurde
    ''' </summary>
    Public ReadOnly Property NewGroupFolder As GroupFolder
        Get
            Return Me.ViewModel.NewGroupFolder
        End Get
    End Property


#Region "Constructor"

    ''' <summary>
    ''' Erstellt einen neuen Dialog zur Anlage eines Ordner oder einer Gruppe
    ''' </summary>
    ''' <param name="parentFolder">Übergeordneter Gruppenordner</param>
    Public Sub New(ByVal proposalName As String, parentFolder As GroupFolderTreeViewItem)
        ' Chaining to the parameterless constructor ensures the controls and the view model exist
        ' before Init runs.
        Me.New()

        ' Parameter aufbereiten und an den Viewmodel übergeben.
        Me.ViewModel.Init(proposalName, parentFolder)
    End Sub

    ''' <summary>
    ''' Erstellt einen neuen Dialog zur Anlage eines Ordner oder einer Gruppe
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Me._viewModel = New NewGroupDlgVM()
        Me.DataContext = Me._viewModel

        ' Focus must run on the thread owning txtbox; this thread only waits briefly and then
        ' queues the call on its dispatcher.
        Dim myProgressThread As New Thread(Sub()
                                               Thread.Sleep(10)
                                               txtbox.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New ThreadStart(Sub()
                                                                                                                            txtbox.Focus()
                                                                                                                        End Sub))
                                           End Sub)
        myProgressThread.Start()
    End Sub

#End Region

#Region "KeyUp"

    Private Sub TextBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then 'Eingabe OK
            ' With an empty name, Enter does nothing and the dialog stays open.
            If Not String.IsNullOrEmpty(Me.ViewModel.Name) Then ButtonOk_Click(sender, e)
        ElseIf e.Key = System.Windows.Input.Key.Escape Then  'Eingabe abbrechen
            ' For a modal dialog, setting DialogResult also closes the window.
            Me.DialogResult = False
        End If
    End Sub

#End Region
#Region "Buttonclick"

    ''' <summary>
    ''' Entgegennahme des Strings über OK-Button
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Me.ViewModel.ExecuteOkCommand()
            ' Only reached when the command did not throw; on an error the dialog stays open and
            ' shows the message.
            Me.DialogResult = True

        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Abbrechen-Button
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = False
    End Sub

#End Region

End Class
End Namespace
