Imports System.Windows.Controls
Imports System.ServiceModel
Imports System.Net
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Client.Fehler

Namespace Settings
''' <summary>
''' Interaction logic for ProxySettingsWindow.xaml
''' </summary>
Partial Public Class ProxySettingsWindow
    Inherits System.Windows.Window

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub BtnCloseClick(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        Try
            ' Setting DialogResult works only when the window was opened with ShowDialog;
            ' otherwise it throws, and the error is shown.
            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub BtnProxyTestClick(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnProxyTest.Click
        Try
            ' Both clients are disposed when the test ends, whether it succeeds or fails.
            Using wsClient As CynoDor.Project.Management.Shared.LicenseService.LicenseServiceClient = ApplicationInfo.GetInfo().LicenseServiceClient
                Using wc = New WebClient()
                    ' A plain GET to the license service endpoint URI through WebClient, which
                    ' uses the process-wide default proxy unless one is set on it.
                    Dim response = wc.DownloadString(wsClient.Endpoint.Address.Uri)
                    ' Any non-empty reply counts as success; network or HTTP errors throw instead
                    ' and are shown by the catch.
                    If Not String.IsNullOrEmpty(response) Then
                        MsgBox("Die Verbindung mit dem CynoDor Lizenzserver konnte erfolgreich hergestellt werden.")
                    Else
                        MsgBox("Die Verbindung mit dem CynoDor Lizenzserver konnte nicht erfolgreich hergestellt werden.")
                    End If
                End Using
            End Using
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

End Class
End Namespace
