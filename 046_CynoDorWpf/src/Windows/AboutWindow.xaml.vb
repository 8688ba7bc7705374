' Shows an about dialog bound to an AboutWindowVM built over an assembly. The public Add methods
' forward to that view model. Errors during construction or while opening the link go to the
' shared error message instead of being thrown.
Namespace Windows
Public Class AboutWindow

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Try
            Me.DataContext = New CynoDor.Wpf.Windows.ViewModel.AboutWindowVM(System.Reflection.Assembly.GetExecutingAssembly)
        Catch ex As Exception
            CynoDor.Wpf.Fehler.Message.Show(ex)
        End Try
    End Sub

    Public Sub New(info As System.Reflection.Assembly)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        'https://msdn.microsoft.com/en-us/library/ms184389.aspx

        Try
            Me.DataContext = New CynoDor.Wpf.Windows.ViewModel.AboutWindowVM(info)
        Catch ex As Exception
            CynoDor.Wpf.Fehler.Message.Show(ex)
        End Try
    End Sub


    ''' <summary>
    ''' All four Add methods need a constructor to have set the view model first. If building it
    ''' failed, DataContext is empty and these calls throw.
    ''' </summary>
    Public Sub AddInfo(key As String, value As String)
        CType(Me.DataContext, CynoDor.Wpf.Windows.ViewModel.AboutWindowVM).AddInfoItem(key, value)
    End Sub

    Public Sub AddSeparator()
        CType(Me.DataContext, CynoDor.Wpf.Windows.ViewModel.AboutWindowVM).AddSeparator()
    End Sub

    Public Sub AddDirectoryPath()
        CType(Me.DataContext, CynoDor.Wpf.Windows.ViewModel.AboutWindowVM).AddDirectoryPath()
    End Sub

    Public Sub AddSystemAndSupportInfo()
        CType(Me.DataContext, CynoDor.Wpf.Windows.ViewModel.AboutWindowVM).AddSystemAndSupportInfo()
    End Sub


    Private Sub Label_MouseDoubleClick_1(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Try
            ' Hands the address to the shell's default handler; a failure is shown, not rethrown.
            System.Diagnostics.Process.Start("http://www.cynodor.example")
        Catch ex As Exception
            CynoDor.Wpf.Fehler.Message.Show(ex)
        End Try
    End Sub
End Class
End Namespace
