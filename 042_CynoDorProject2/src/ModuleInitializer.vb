''' <summary>
''' Initialize constructs an AppBootstrapper and keeps no reference, so only the constructor's
''' effects remain.
''' </summary>
Public Module ModuleInitializer
    Public Sub Initialize()
        Dim bootstrapper = New AppBootstrapper()
    End Sub
End Module
