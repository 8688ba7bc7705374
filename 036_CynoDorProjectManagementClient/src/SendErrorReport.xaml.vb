Imports CynoDor.Project.Management.Client.ViewModel

''' <summary>
''' The error report dialog over SendErrorReportVM; it closes once the mail was sent.
''' </summary>
Partial Public Class SendErrorReport

  Public Sub New()
    InitializeComponent()
    Dim vm As New SendErrorReportVM With {.Owner = Me}
    DataContext = vm
    AddHandler vm.SendComplete, Sub() Dispatcher.Invoke(Sub() Close())
  End Sub

End Class
