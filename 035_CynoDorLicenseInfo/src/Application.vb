Imports System.Reflection

Partial Class Application

    ''' <summary>
    ''' Gives assembly metadata for the assembly that contains this code.
    ''' </summary>
    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            ' Each read builds a new AssemblyInfo, because nothing is cached between calls.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
        End Get
    End Property

End Class
