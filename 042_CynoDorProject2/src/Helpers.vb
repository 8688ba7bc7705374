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
End Module
