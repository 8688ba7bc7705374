Namespace Fehler

    ''' <summary>
    ''' Fehlermeldung anzeigen (oder Protokollieren)
    ''' </summary>
    ''' <remarks>
    ''' <para>Diese Klasse bietet alle Funktionen um Fehler zu exportieren oder anzuzeigen.</para>
    ''' </remarks>
    Friend Class Message

        ''' <summary>
        ''' Exception per MessageBox anzeigen
        ''' </summary>
        ''' <param name="ex">die Exeption</param>
        ''' <remarks>
        ''' <para>Sofern in der Exception auch eine InnerException enthalten ist, so wird 
        ''' diese ebenfalls angezeigt.</para>
        ''' </remarks>
        Protected Friend Shared Sub Show(ByVal ex As Exception)
            ' Display is passed on to the shared error message class. This class only forwards the
            ' exception.
            Dim _msg As New CynoDor.Shared.Error.Message
            _msg.Show(ex)
        End Sub

        ''' <summary>
        ''' Exception in eine Protokolldatei schreiben
        ''' </summary>
        ''' <param name="ex">die Exeption</param>
        ''' <remarks>
        ''' <para>Sofern in der Exception auch eine InnerException enthalten ist, so wird 
        ''' diese ebenfalls geschrieben.</para>
        ''' </remarks>
        Protected Friend Shared Sub Write(ByVal ex As Exception)
            ' Logging is passed on to the shared protocol class. A new instance is created for
            ' every call.
            Dim _protokoll As New CynoDor.Shared.Error.Protocol
            _protokoll.Write(ex)
        End Sub
    End Class

End Namespace
