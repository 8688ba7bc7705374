Imports System.Reflection
Imports System.Windows.Threading
Imports Caliburn.Micro

''' <summary>
''' Caliburn-Bootstrapper des Add-ins: meldet die Views und ViewModels dieser Assembly an.
''' MapInfo Pro hält die WPF-Application, daher hängt er sich nicht an sie (base(False)).
''' </summary>
Friend Class AppBootstrapper
    Inherits BootstrapperBase

    Public Sub New()
        MyBase.New(False)
        Initialize()
    End Sub

    Protected Overrides Function SelectAssemblies() As IEnumerable(Of Assembly)
        Return {Assembly.GetExecutingAssembly()}
    End Function

    Protected Overrides Sub OnUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs)
        MyBase.OnUnhandledException(sender, e)
        Fehler.Message.Show(e.Exception)
    End Sub
End Class
