Imports System.Threading
Imports System.IO
Imports System.Drawing

Namespace CynoDor.Tools

    ''' <summary>
    ''' Datei- und Ordner-Funktionen
    ''' </summary>
    Public Class InOut

#Region " Icon-Handling "

        ''' <summary>
        ''' The values equal the pixel edge length; GetFileImage turns Small into the key suffix
        ''' "16" and Large into "32", while Unknown adds no size suffix.
        ''' </summary>
        Public Enum ImageSize
            Unknown = 0
            Small = 16
            Large = 32
        End Enum

        ''' <summary>
        ''' Decides whether GetFileImage looks up a plain resource key (Icon) or a key with the
        ''' "_png" suffix (Image); only the Image kind also receives a size suffix.
        ''' </summary>
        Private Enum ImageType
            Icon = 0
            Image = 1
        End Enum

        ''' <summary>
        ''' Returns True when the directory already existed or was created, and False for a null or
        ''' empty path or when the path's root (the drive or share of the path) does not exist.
        ''' DirectoryInfo.Create also creates missing intermediate folders, and exceptions from it
        ''' are not caught here.
        ''' </summary>
        Public Shared Function CreateDirectory(ByVal path As String) As Boolean
            Dim success As Boolean = False
            If Not String.IsNullOrEmpty(path) Then
                If Not IO.Directory.Exists(path) Then
                    Dim dirInfo As New System.IO.DirectoryInfo(path)
                    ' Checking the root first means a path on a missing drive returns False
                    ' instead of attempting creation.
                    If IO.Directory.Exists(dirInfo.Root.ToString) Then
                        dirInfo.Create()
                    Else
                        Return False
                    End If
                End If
                ' Reached both when the directory already existed and after it was created.
                success = True
            End If
            Return success
        End Function

        ''' <summary>
        ''' Returns True only when an existing file was deleted; an empty name or a missing file
        ''' yields False, while an exception from File.Delete itself reaches the caller.
        ''' </summary>
        Public Shared Function FileDelete(ByVal fName As String) As Boolean
            If String.IsNullOrEmpty(fName) Then Return False
            If IO.File.Exists(fName) Then
                IO.File.Delete(fName)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Tests write access by actually opening the file for appending, which leaves its contents
        ''' unchanged. A missing file, the read-only attribute or any exception while opening (for
        ''' example a locked file or denied access) gives False.
        ''' </summary>
        Public Shared Function FileIsWriteable(ByVal fName As String) As Boolean
            Dim writer As IO.StreamWriter = Nothing
            Try
                If Not IO.File.Exists(fName) Then Return False

                Dim fInfo As New System.IO.FileInfo(fName)
                If (fInfo.Attributes And IO.FileAttributes.ReadOnly) <> 0 Then Return False

                writer = fInfo.AppendText
                Return True
            Catch ex As Exception
                Return False
            Finally
                ' Runs on every path, including the True return, so the append handle is released
                ' before the caller uses the file.
                If writer IsNot Nothing Then writer.Close()
            End Try
        End Function

        ''' <summary>
        ''' Carries the file name into the worker thread of FileExistsWithTimeout and the results
        ''' back out; FunctionCompleted separates "checked and absent" from "check never finished".
        ''' </summary>
        Private Class SpecialFileInfo
            'Dieser Typ wird mit FileExists, einerEtwas langsameren aber 
            'ThreadSafe-Alternative zu FileInfo.Exists benötigt:
            Public FileName As String
            Public Exists As Boolean
            Public FunctionCompleted As Boolean
        End Class

        ''' <summary>
        ''' Runs File.Exists on its own thread so that a slow path cannot hold the caller much
        ''' longer than the timeout. The thread state is polled every 100 ms; with milliSeconds =
        ''' 250 the loop sleeps up to three times, about 300 ms in all. If the worker has not
        ''' finished, the result is False because FunctionCompleted was never set.
        ''' </summary>
        Public Shared Function FileExistsWithTimeout(ByVal milliSeconds As Integer, ByVal fileName As String) As Boolean
            Dim stopUhr As New Stopwatch
            Dim thrFileExists As New Thread(AddressOf InOut.FileExists)
            Dim inData As New SpecialFileInfo
            inData.FileName = fileName
            thrFileExists.Start(inData)
            stopUhr.Start()
            ' The loop ends as soon as the worker leaves the Running state or the elapsed time
            ' reaches the limit, whichever comes first.
            While (thrFileExists.ThreadState = Threading.ThreadState.Running) And (stopUhr.ElapsedMilliseconds < milliSeconds)
                Thread.Sleep(100)
            End While
            If (thrFileExists.ThreadState = Threading.ThreadState.Running) Then
                Try
                    ' Any exception from Abort is ignored; the result then depends only on the
                    ' flags the worker managed to set.
                    thrFileExists.Abort()
                Catch ex As Exception

                End Try
            End If
            ' Both flags are needed: Exists alone is False by default, so only a completed check
            ' can report True.
            Return (inData.FunctionCompleted AndAlso inData.Exists)

        End Function

        ''' <summary>
        ''' Takes Object to match the parameterized thread start; Exists is written before
        ''' FunctionCompleted, so a set completion flag means the result is already in place.
        ''' </summary>
        Private Shared Sub FileExists(ByVal spFileInfo As Object)
            'ThreadSafe über info
            Dim fInfo As SpecialFileInfo = CType(spFileInfo, SpecialFileInfo)
            fInfo.Exists = IO.File.Exists(fInfo.FileName)
            fInfo.FunctionCompleted = True
        End Sub

        ''' <summary>
        ''' Pfade können drei Typen entsprechen:<br/>
        ''' - File<br/>
        ''' - Directory<br/>
        ''' - Hyperlink
        ''' </summary>
        Public Structure FileTypeProps

            Public Enum Type
                Unknown
                File
                Directory
                Link
            End Enum

            Public FullName As String
            Public Typ As Type

        End Structure

        ''' <summary>
        ''' Checks in this order: existing file, existing directory, hyperlink prefix, then a
        ''' name-based guess for paths that do not exist. A null argument fails in the hyperlink
        ''' check because StartsWith is called on it. FullName always holds the input unchanged.
        ''' </summary>
        Public Shared Function GetFileType(ByVal strIn As String) As FileTypeProps
            Dim fProps As FileTypeProps
            If IO.File.Exists(strIn) Then
                fProps.Typ = FileTypeProps.Type.File
            ElseIf IO.Directory.Exists(strIn) Then
                fProps.Typ = FileTypeProps.Type.Directory
            ElseIf RegExp.IsHyperLink(strIn) Then
                fProps.Typ = FileTypeProps.Type.Link
            ElseIf strIn.StartsWith("\\") Or InStr(strIn, ":\") > 0 Then
                ' A UNC path or a path with ":\" counts as a file when its last dot is followed by
                ' exactly three or four characters. For example, "C:\x\report.docx" has length 16
                ' and its last dot at index 11 (16-5), so it is a File, while "C:\x\archive.v1" is
                ' treated as a Directory.
                If InStr(strIn, ".") > 0 And (strIn.LastIndexOf(".") = strIn.Length - 4 Or strIn.LastIndexOf(".") = strIn.Length - 5) Then
                    fProps.Typ = FileTypeProps.Type.File
                Else
                    fProps.Typ = FileTypeProps.Type.Directory
                End If
            Else
                fProps.Typ = FileTypeProps.Type.Unknown
            End If
            fProps.FullName = strIn
            Return fProps
        End Function

        ''' <summary>
        ''' Dateigröße in MB oder KB
        ''' </summary>
        Public Shared Function GetFileSize(ByVal di As DirectoryInfo) As String
            'hier bitte addieren
            Dim filesize As Long = 0
            ' GetFiles lists only the top-level files, so the contents of subfolders are not
            ' counted.
            For Each fi As FileInfo In di.GetFiles
                filesize += fi.Length
            Next
            Return GetFileSize(filesize)
        End Function

        ''' <summary>
        ''' Dateigröße in MB oder KB
        ''' </summary>
        Public Shared Function GetFileSize(ByVal fileName As String) As String
            ' A missing file gives an empty string rather than "0 Bytes".
            If IO.File.Exists(fileName) Then
                Dim FI As FileInfo = New FileInfo(fileName)
                Return GetFileSize(FI.Length)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Dateigröße in MB oder KB
        ''' </summary>
        Public Shared Function GetFileSize(ByVal fi As FileInfo) As String
            Return GetFileSize(fi.Length)
        End Function

        ''' <summary>
        ''' Dateigröße in MB oder KB
        ''' </summary>
        Private Shared Function GetFileSize(ByVal size As Long) As String
            ' The thresholds are 1024^3, 1024^2 and 1024. Values are formatted with two decimals
            ' and digit grouping in the current culture; for example, 1536 becomes 1536/1024 =
            ' 1.5, shown as "1.50 KB", and 512 stays an integer, "512 Bytes".
            If size >= 1073741824 Then
                'GB
                Return FormatNumber((size / 1024 / 1024 / 1024), 2, , True, True) & " GB"
            ElseIf size >= 1048576 Then
                'MB
                Return FormatNumber((size / 1024 / 1024), 2, , True, True) & " MB"
            ElseIf size >= 1024 Then
                'KB
                Return FormatNumber((size / 1024), 2, , True, True) & " KB"
            ElseIf size < 1024 Then
                Return size & " Bytes"
            End If
            Return ""
        End Function

        ''' <summary>
        ''' An empty sequence sums to 0 and yields "0 Bytes".
        ''' </summary>
        Public Shared Function GetFileSize(ByVal fInfos As IEnumerable(Of FileInfo)) As String
            Dim fSize As Int64 = 0
            For Each fInfo As FileInfo In fInfos
                fSize += fInfo.Length
            Next
            Return GetFileSize(fSize)
        End Function

        ''' <summary>
        ''' trims the directory name from the file name
        ''' </summary>
        Public Shared Function GetRelativePath(ByVal fileName As String, ByVal directoryName As String) As String
            ' The prefix comparison ignores case, and the directory is cut off together with one
            ' separator. For example, "C:\Data\sub\a.txt" with "c:\data" has "\" at index 7 and
            ' gives "sub\a.txt". "C:\Database\a.txt" with "C:\Data" has no separator at that
            ' position and is returned unchanged, as is any name without a match.
            Dim relativePath As String = fileName
            If Not String.IsNullOrEmpty(fileName) _
            AndAlso Not String.IsNullOrEmpty(directoryName) Then
                If fileName.StartsWith(directoryName, StringComparison.CurrentCultureIgnoreCase) Then
                    If directoryName.EndsWith("\") OrElse directoryName.EndsWith("/") Then
                        relativePath = fileName.Substring(directoryName.Length)
                    ElseIf fileName.Length > directoryName.Length AndAlso (fileName(directoryName.Length) = "\"c OrElse fileName(directoryName.Length) = "/"c) Then
                        relativePath = fileName.Substring(directoryName.Length + 1)
                    End If
                End If
            End If
            Return relativePath
        End Function

        ''' <summary>
        ''' Gibt die Typen-Icons der verknüpften Programme zurück (Icon)<br/>
        ''' :: 16x16px ::
        ''' </summary>
        ''' <param name="fileName">Dateiname (mit Endung)</param>
        Public Shared Function GetFileIcon(ByVal fileName As String) As Icon
            ' The extension is lowercased and stripped of its dot before lookup, for example
            ' "Report.PDF" gives "pdf"; Unknown size is passed because icon keys carry no size
            ' suffix.
            Return CType(GetFileImage(IO.Path.GetExtension(fileName).ToLower.TrimStart("."c), ImageType.Icon, ImageSize.Unknown), Icon)
        End Function

        ''' <summary>
        ''' Uses the fixed key "folder" in place of an extension.
        ''' </summary>
        Public Shared Function GetDirectoryIcon() As Icon
            Return CType(GetFileImage("folder", ImageType.Icon, ImageSize.Unknown), Icon)
        End Function

        Public Shared Function GetHyperlinkIcon() As Icon
            Return CType(GetFileImage("url", ImageType.Icon, ImageSize.Unknown), Icon)
        End Function

        ''' <summary>
        ''' Gibt die Typen-Icons der verknüpften Programme zurück (Image)
        ''' </summary>
        ''' <param name="fileName">Dateiname (mit Endung)</param>
        Public Shared Function GetFileImage(ByVal fileName As String, ByVal size As ImageSize) As Image
            ' Same key derivation as GetFileIcon, but with the "_png" kind, so the requested size
            ' selects the variant.
            Return CType(GetFileImage(IO.Path.GetExtension(fileName).ToLower.TrimStart("."c), ImageType.Image, size), Image)
        End Function

        Public Shared Function GetDirectoryImage(ByVal size As ImageSize) As Image
            Return CType(GetFileImage("folder", ImageType.Image, size), Image)
        End Function

        Public Shared Function GetHyperlinkImage(ByVal size As ImageSize) As Image
            Return CType(GetFileImage("url", ImageType.Image, size), Image)
        End Function

        ''' <summary>
        ''' Gibt die Typen-Icons der verknüpften Programme zurück (Image oder Icon)
        ''' </summary>
        ''' <param name="ext">Dateiendung!!! (.TrimStart("."c))</param>
        ''' <param name="type">Icon oder Image</param>
        Private Shared Function GetFileImage(ByVal ext As String, ByVal type As ImageType, ByVal size As ImageSize) As Object
            ' Normalizes aliases to a shared resource name, for example "jpeg" becomes "img",
            ' "doc" becomes "docx" and "mov" becomes "avi"; extensions not listed pass through
            ' unchanged.
            Select Case ext
                Case "pdf"
                    ext = "pdf"
                Case "doc", "docx"
                    ext = "docx"
                Case "xls", "xlsx"
                    ext = "xlsx"
                Case "mdb", "mde"
                    ext = "mdb"
                Case "ppt", "pptx"
                    ext = "ppt"
                Case "bmp"
                    ext = "bmp"
                Case "png", "jpg", "jpeg"
                    ext = "img"
                Case "gif"
                    ext = "gif"
                Case "avi", "mpg", "mov", "mpeg"
                    ext = "avi"
                Case "txt"
                    ext = "txt"
            End Select

            Dim sTypeIdentifier As String = ""
            Select Case type
                Case ImageType.Icon
                    sTypeIdentifier = ""
                Case ImageType.Image
                    sTypeIdentifier = "_png"
            End Select

            Dim sSizeIdentifier As String = ""
            ' Icons have one key per type, so the size suffix is only appended for the Image kind.
            If sTypeIdentifier <> "" Then
                Select Case size
                    Case ImageSize.Small
                        sSizeIdentifier = "16"
                    Case ImageSize.Large
                        sSizeIdentifier = "32"
                End Select
            End If

            ' The key is extension, type suffix and size suffix, for example "xls" as a Small
            ' Image gives "xlsx_png16". When no such resource exists, the "unknown" key with the
            ' same suffixes is tried; if that is also absent, Nothing is returned to the casting
            ' callers.
            Dim obj As Object = My.Resources.ResourceManager.GetObject(String.Format("{0}{1}{2}", ext, sTypeIdentifier, sSizeIdentifier), My.Resources.Culture)
            If obj Is Nothing Then _
            obj = My.Resources.ResourceManager.GetObject(String.Format("{0}{1}{2}", "unknown", sTypeIdentifier, sSizeIdentifier), My.Resources.Culture)
            Return obj

        End Function

#End Region

    End Class


End Namespace
