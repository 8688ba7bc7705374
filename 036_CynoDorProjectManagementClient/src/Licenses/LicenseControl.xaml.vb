Imports CynoDor.Project.Management.Client.Licenses.ViewModel

Namespace Licenses

Public Class LicenseControl
    Inherits BaseManagementControl

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Try
            ' A failure while creating the view model is shown and leaves the control without a
            ' DataContext.
            Dim _ViewModel As New LicenseControlVM With
              {.Owner = Me}
            DataContext = _ViewModel
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

End Class
End Namespace
