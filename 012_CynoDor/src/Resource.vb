Imports System

Public Class Resource

    ''' <summary>
    ''' Text der Fehlerausgabe
    ''' </summary>
    Const MsgResource = "Die Ressource {0} existiert nicht in der aktuellen Assembly."

    ''' <summary>
    ''' liefert die Resource als Stream
    ''' </summary>
    ''' <param name="name">Resourcedateiname</param>
    ''' <returns>Stream - Objekt</returns>
    Public Shared Function GetResourceStream(ByVal name As String) As IO.Stream

        Try
            ' get the current Assembly
            Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

            ' get the embedded resource as a stream
            Dim resourceInstance As New CynoDor.Resource
            ' This overload prefixes the name with the namespace of the given type, so
            ' "app.ico" is looked up as "CynoDor.app.ico".
            Dim resourceStream As IO.Stream = currentAssembly.GetManifestResourceStream(resourceInstance.GetType(), name)

            ' check that the resource exists
            If resourceStream Is Nothing Then _
                Throw New InvalidOperationException( _
                    String.Format(MsgResource, name))

            ' return the stream
            Return resourceStream

        Catch ex As Exception

            ' Throw without an argument rethrows with the original stack trace.
            Throw

        End Try

    End Function


    ''' <summary>
    ''' liefert das Iconobjekt einer Resource
    ''' </summary>
    ''' <param name="name">Resource-Dateiname</param>
    ''' <returns>Iconobjekt</returns>
    Public Shared Function GetResourceIcon(ByVal name As String) As Drawing.Icon

        ' The stream is handed to the Icon and is not closed here.
        Return New Drawing.Icon(GetResourceStream(name))

    End Function

    ''' <summary>
    ''' Entpackt Ressource als Datei
    ''' </summary>
    ''' <param name="name">Resourcedateiname</param>
    ''' <param name="extractPath">Dateiname des entpackten Files</param>
    ''' <returns>True bei erfolg, False bei Fehler</returns>
    Public Shared Function ExtractResource(ByVal name As String, ByVal extractPath As String) As Boolean

        ' the stream we will use to read the resource data
        Dim rstream As IO.Stream = Nothing
        ' the stream we will use to write the resource data to file
        Dim fstream As IO.FileStream = Nothing
        ' Nothing is caught here, so errors reach the caller after both streams are closed,
        ' and the function never returns False. FileMode.Create overwrites an existing file.
        Try

            ' get the resource as a stream
            rstream = GetResourceStream(name)

            ' open the file stream for writing
            fstream = New IO.FileStream(extractPath, IO.FileMode.Create)

            ' buffer variable for the read data
            Dim data As Integer

            ' Copies byte by byte until ReadByte returns -1 at the end of the stream; an empty
            ' resource gives an empty file.
            Do

                ' read from the resource
                data = rstream.ReadByte

                ' check if we got something
                If data > -1 Then

                    ' write to the file
                    fstream.WriteByte(CType(data, Byte))

                End If

                ' process while stream has data
            Loop While data > -1

            ' data extracted from resource to file, return true
            Return True

        Finally

            ' ensure that the input stream is closed
            Try
                ' Each close has its own Try, so a failure here neither skips the other close
                ' nor replaces the original exception.
                If rstream IsNot Nothing Then _
                    rstream.Close()
            Catch
            End Try

            ' ensure that the output stream is closed
            Try
                If fstream IsNot Nothing Then _
                    fstream.Close()
            Catch
            End Try

        End Try

    End Function

    ''' <summary>
    ''' translate String by GetResString(). Returns "arg: NoTextFound!" if not found
    ''' </summary>
    ''' <param name="name">name of resource</param>
    ''' <returns>resource text</returns>
    Public Shared Function GetResStr(ByVal name As String) As String

        Try

            ' GetString(name) looks up with the thread's CurrentUICulture.
            Dim rm As String = CynoDor.Resources.Resources.ResourceManager.GetString(name)
            ' Missing and empty texts both give the placeholder, e.g. "Title: NoTextFound!".
            If String.IsNullOrEmpty(rm) Then rm = name & ": NoTextFound!"
            Return rm

        Catch ex As Exception

            Return name & ": NoTextFound!"

        End Try

    End Function

    ''' <summary>
    ''' translate String by GetResString(). Retruns Argument if not found
    ''' </summary>
    Public Shared Function GetResStr(ByVal name As String, ByVal arg0 As String) As String

        Dim rm As String = Nothing
        Try

            rm = GetResStr(name)
            ' "File {0}" with "a.txt" gives "File a.txt". If the text needs more arguments
            ' than given, String.Format throws and the unformatted text is returned below.
            Return String.Format(rm, arg0)

        Catch
        End Try

        Return rm

    End Function

    ''' <summary>
    ''' translate String by GetResString(). Retruns Argument if not found
    ''' </summary>
    Public Shared Function GetResStr(ByVal name As String, ByVal arg0 As String, ByVal arg1 As String) As String

        Dim rm As String = Nothing
        Try

            rm = GetResStr(name)
            ' Same fallback: a format error returns the unformatted text.
            Return String.Format(rm, arg0, arg1)

        Catch
        End Try

        Return rm

    End Function

    ''' <summary>
    ''' translate String by GetResString(). Retruns Argument if not found
    ''' </summary>
    Public Shared Function GetResStr(ByVal name As String, ByVal arg0 As String, ByVal arg1 As String, ByVal arg2 As String) As String

        Dim rm As String = Nothing
        Try

            rm = GetResStr(name)
            ' Same fallback: a format error returns the unformatted text.
            Return String.Format(rm, arg0, arg1, arg2)

        Catch
        End Try

        Return rm

    End Function

End Class
