' Proposes a free group or folder name each time the control's visibility changes, then selects
' and focuses the name box after a short delay on a pool thread. Result returns whatever the box
' holds.
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Windows

Namespace TreeComboBox
    ''' <summary>
    ''' Interaction logic for NewGroupFolderControl.xaml
    ''' </summary>
    Public Class NewGroupFolderControl
        Inherits NewContentControl

        Public Sub New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

            AddHandler Me.IsVisibleChanged, AddressOf Visibility_Changed

        End Sub

        Private Sub Visibility_Changed(sender As Object, e As DependencyPropertyChangedEventArgs)

            Using groupFolderBL As New [Shared].GroupAndFolderBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)

                ' GetGroupFolder is handed to GetNextFreeName as a delegate, starting from
                ' NewFolderName.
                cntGroupFoldername.Text = [Shared].ProjektManagementDataStoreBL.GetNextFreeName(NewFolderName, AddressOf groupFolderBL.GetGroupFolder)

                ' SetFocus runs later on a pool thread and never uses groupFolderBL, so disposing
                ' it at End Using does not affect the focusing.
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf SetFocus)

            End Using

        End Sub

        Private Sub SetFocus(ByVal stateInfo As Object)

            System.Threading.Thread.Sleep(200)

            ' WPF controls may only be touched through their dispatcher, so the selection and
            ' focus are marshalled back to the UI thread.
            cntGroupFoldername.Dispatcher.Invoke(Sub()
                                                     cntGroupFoldername.SelectAll()
                                                     cntGroupFoldername.Focus()
                                                 End Sub)

        End Sub

        Public Overrides ReadOnly Property Result As Object
            Get
                ' Holds the proposed name unless the user edited it.
                Return cntGroupFoldername.Text
            End Get
        End Property

    End Class

End Namespace
