''' <summary>
''' An empty class with only a parameterless constructor and no data or behaviour.
''' </summary>
Public Class GeomType
    Public Sub New()

    End Sub
End Class
