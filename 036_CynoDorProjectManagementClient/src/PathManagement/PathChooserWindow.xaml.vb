' Dialog for choosing a path. It binds a PathChooserWindowVM, closes with the result raised by the
' view model's CloseDialog event, and treats a list double-click like the OK command.
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel

Namespace PathManagement
Public Class PathChooserWindow

    Public WithEvents ViewModel As PathChooserWindowVM

    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' showTableBrowserOnExit goes straight to the view model. The parameterless constructor passes
    ''' True.
    ''' </summary>
    Public Sub New(showTableBrowserOnExit As Boolean)
        Me.InitializeComponent()

        Me.ViewModel = New PathChooserWindowVM(showTableBrowserOnExit)
        Me.DataContext = Me.ViewModel
    End Sub

    Private Sub CloseDialog(dlgOK As Boolean) Handles ViewModel.CloseDialog
        Me.DialogResult = dlgOK
    End Sub

    Private Sub ListBoxMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Me.ViewModel.OkCommand.Execute(Nothing)
    End Sub

End Class
End Namespace
