Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.Licenses.ViewModel

Namespace Licenses
Public Class BorrowLicenseWindow

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Try
            ' If creating the view model fails, the error is shown and the window still opens,
            ' with no DataContext and empty lists.
            Me.DataContext = New BorrowLicenseWindowVM()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub

End Class
End Namespace
