' Code-behind for a dialog that asks for a new interface name, giving its view model the existing
' interface names and a proposed name; OK and Cancel set DialogResult for the caller.
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.UserManagement.ViewModel

Namespace UserManagement

  Public Class NewUserInterfaceWindow

    Public Sub New(ByVal newName As String, ByVal interfaceNamesList As List(Of String))

      ' Dieser Aufruf ist für den Designer erforderlich.
      Me.InitializeComponent()

      ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
      Me.DataContext = New NewUserInterfaceVM(interfaceNamesList, newName)

    End Sub


    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
      DialogResult = True
      Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
      DialogResult = False
      Close()
    End Sub


    Private Sub NewUserInterfaceWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      ' Pushes the pre-filled name into the bound source on load, so the view model sees it before
      ' any edit.
      Me.txtInterfaceName.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub
  End Class
End Namespace
