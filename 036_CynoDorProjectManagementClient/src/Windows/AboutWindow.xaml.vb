' Code-behind for an about dialog. Each constructor builds an AboutWindowVM from an assembly, the
' executing one by default, and makes it the DataContext; any failure is reported through
' Fehler.Message.Show. The public Add methods cast DataContext back to that view model and forward
' to it, so callers add rows after construction.
Imports System.Reflection
Imports System.Windows.Input

Namespace Windows

Public Class AboutWindow
  Public Sub New()
    InitializeComponent()
    Try
      DataContext = New ViewModel.AboutWindowVM(Assembly.GetExecutingAssembly())
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub

  Public Sub New(info As Assembly)
    InitializeComponent()
    Try
      DataContext = New ViewModel.AboutWindowVM(info)
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub


  Public Sub AddInfo(key As String, value As String)
    CType(DataContext, ViewModel.AboutWindowVM).AddInfoItem(key, value)
  End Sub

  Public Sub AddSeparator()
    CType(DataContext, ViewModel.AboutWindowVM).AddSeparator()
  End Sub

  Public Sub AddDirectoryPath()
    CType(DataContext, ViewModel.AboutWindowVM).AddDirectoryPath()
  End Sub

  Public Sub AddSystemAndSupportInfo()
    CType(DataContext, ViewModel.AboutWindowVM).AddSystemAndSupportInfo()
  End Sub

  Private Sub Label_MouseDoubleClick_1(sender As Object, e As MouseButtonEventArgs)
    Try
      ' The vendor address is handed to Process.Start, and a launch failure is reported instead of
      ' thrown.
      Process.Start("http://www.vendor.example")
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub
End Class

End Namespace
