Imports System.Threading

Public Module Helpers
    ''' <summary>
    ''' Führt die Funktion bis zu tries-mal aus, solange sie eine Ausnahme vom Typ TEx wirft, und wartet
    ''' dazwischen delayMilliseconds. Beim letzten Versuch wird die Ausnahme weitergegeben.
    ''' </summary>
    Public Function TryExecute(Of TEx As Exception, T)(tries As Integer, func As Func(Of T), delayMilliseconds As Integer) As T
        For attempt = 1 To tries
            Try
                Return func()
            Catch ex As TEx When attempt < tries
                Thread.Sleep(delayMilliseconds)
            End Try
        Next
        Return func()
    End Function

    ''' <summary>
    ''' Die Layer innerhalb des Gruppenlayers groupName der Karte.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function LayersWithinGroup(mapper As CynoDor.Contracts.Gis.IGisApplication.IMapper, groupName As String) As List(Of CynoDor.Contracts.Gis.IGisApplication.IMapper.ILayer)
        Return mapper.GroupLayer(groupName).Layers
    End Function

    ''' <summary>
    ''' Teilstring ab startIndex mit length Zeichen; defaultValue, wenn der Bereich nicht im Text liegt.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function Substring(value As String, startIndex As Integer, length As Integer, defaultValue As String) As String
        If value Is Nothing OrElse startIndex < 0 OrElse length < 0 OrElse startIndex + length > value.Length Then Return defaultValue
        Return value.Substring(startIndex, length)
    End Function
End Module
