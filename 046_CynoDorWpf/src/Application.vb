''' <summary>
''' WPF application class whose shared Info property creates a new AssemblyInfo for the executing
''' assembly each time it is read.
''' </summary>
Friend Class Application
    Inherits System.Windows.Application

    Friend Shared ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <System.Diagnostics.DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
        End Get
    End Property

End Class
