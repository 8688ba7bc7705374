' Appends each message, stamped with the current time, to debug.txt in the folder given by
' LogPath, starting the file over once it reaches a million bytes.
Imports System.IO
Namespace CynoDor.Tools
''' <summary>
''' Summary description for Debug
''' </summary>
Public Class Debug

    Private Const DEBUG_FILE As [String] = "debug.txt"
    Private mLogPath As [String]

    Public Sub New()
    End Sub

    Public Property LogPath() As [String]
        Get
            Return mLogPath
        End Get
        Set(value As String)
            mLogPath = value
        End Set
    End Property

    Private ReadOnly Property LogFile() As [String]
        Get
            Return Path.Combine(LogPath, DEBUG_FILE)
        End Get
    End Property


    Public Sub Write(msg As [String])
        Dim sr As StreamWriter = Nothing
        Dim logFileName As [String] = LogFile
        Dim append As Boolean

        If File.Exists(logFileName) Then
            Dim fi As New FileInfo(logFileName)
            ' At 1,000,000 bytes or more, or when no file exists, append stays False, so the
            ' writer starts the file afresh.
            append = fi.Length < 1000000
        End If

        ' Code page 1252 is used, a single-byte encoding.
        Dim fileEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

        ' Errors while opening or writing are swallowed and never reach the caller.
        Try
            sr = New StreamWriter(logFileName, append, fileEncoding)
            sr.WriteLine(CStr(DateTime.Now) & ": " & msg)
        Catch
        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
        End Try
    End Sub
End Class
End Namespace
