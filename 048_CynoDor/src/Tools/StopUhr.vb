Imports System.Text

Namespace CynoDor.Tools

    ''' <summary>
    ''' Mini-Stoppuhr, die die Zeitdauer zwischen zwei Aufrufen ermittelt und zurückgibt (in Millisekunden)
    ''' </summary>
    Public Class StopUhr
        ''' <summary>
        ''' All three fields hold Environment.TickCount milliseconds; mBegin is fixed at
        ''' construction, and mStart moves with every GetTime call.
        ''' </summary>
        Private mBegin As Integer
        Private mStart As Integer
        Private mEnde As Integer

        Public Sub New()
            mBegin = Environment.TickCount
            mStart = mBegin
            mEnde = Nothing
        End Sub

        ''' <summary>
        ''' Gibt die Zeitdauer seit dem letzten Aufruf zurück.
        ''' </summary>
        ''' <returns>String: "Zeitdauer: x Sekunden!"</returns>
        Public Function GetTime() As String
            ' Measures the lap since construction or the previous GetTime and then restarts it;
            ' 2500 ms gives "Zeitdauer: 2.5 Sekunden!" with the culture's decimal separator.
            Dim sM As Integer = (Environment.TickCount - mStart)
            Dim sS As Double = sM / 1000
            mStart = Environment.TickCount
            Return "Zeitdauer: " & sS.ToString & " Sekunden!"
        End Function

        Public Function GetTimeComplete() As String
            Dim sM As Integer = (Environment.TickCount - mBegin)
            Dim sS As Double = sM / 1000
            Return "Zeitdauer (gesamt): " & sS.ToString & " Sekunden!"
        End Function

        ''' <summary>
        ''' Returns raw milliseconds and does not reset mStart, so the lap keeps running.
        ''' </summary>
        Public Function GetTimeAsDouble() As Double
            Return Environment.TickCount - mStart
        End Function

#Region " MessageBuilder "

        Private mMessage As StringBuilder

        Private ReadOnly Property MessageBuilder() As StringBuilder
            Get
                If mMessage Is Nothing Then
                    mMessage = New StringBuilder()
                End If
                Return mMessage
            End Get
        End Property

        Public Sub AddTimeStamp()
            ' Appends only an empty line; no time is taken.
            MessageBuilder.AppendLine(Nothing)
        End Sub

        ''' <summary>
        ''' A non-empty message is prefixed as "msg: ", and the GetTime call also starts a new lap.
        ''' </summary>
        Public Sub AddTimeStamp(ByVal msg As String)
            If Not String.IsNullOrEmpty(msg) Then
                msg &= ": "
            End If
            MessageBuilder.AppendLine(msg & GetTime())
        End Sub

        Public Function GetMessage() As String
            ' Each call appends another total line, so repeated calls add repeated totals to the
            ' message.
            MessageBuilder.AppendLine(GetTimeComplete())
            Return MessageBuilder.ToString
        End Function

#End Region

    End Class

End Namespace
