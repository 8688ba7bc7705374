Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Namespace CynoDor.Tools

    Public Class Zip

        ''' <summary>
        ''' Wraps working with a zip-file into handy functions
        ''' </summary>
        ''' <param name="directoryName">Directory path</param>
        ''' <param name="destFileName">Destination path</param>
        ''' <param name="overwriteDestFile">flag whether the destination file may be overwritten if it already exists</param>
        Public Shared Sub CreateDirectory(ByVal directoryName As String, _
                                          ByVal destFileName As String, _
                                          ByVal overwriteDestFile As Boolean)
            ' A missing source directory ends the call silently, without creating the destination.
            If Not Directory.Exists(directoryName) Then Exit Sub

            If File.Exists(destFileName) Then
                If overwriteDestFile Then File.Delete(destFileName)
            End If

            ' Ensures a file exists at the destination before ZipFile.Create; when overwrite is
            ' False, an existing file is left in place and used.
            If Not File.Exists(destFileName) Then
                'required, as SharpZipLib apparently uses its own FileIO and does not recreate
                'the file as long as it already exists.
                Dim fs As FileStream = Nothing
                fs = File.Create(destFileName)
                fs.Close()
            End If

            If File.Exists(destFileName) Then
                Dim archive As ZipFile = Nothing
                Try
                    archive = ZipFile.Create(destFileName)
                    ' The Finally block commits even if AddDirectory threw, so entries added
                    ' before the failure are written before the archive is closed.
                    archive.BeginUpdate()
                    AddDirectory(New DirectoryInfo(directoryName), archive)
                Finally
                    If archive IsNot Nothing Then
                        If archive.IsUpdating Then archive.CommitUpdate()
                        archive.Close()
                    End If
                End Try
            End If
        End Sub

        Private Shared Sub AddDirectory(ByVal directory As DirectoryInfo, _
                                        ByVal archive As ZipFile)
            ' Using the parent as root keeps the folder's own name in every entry; zipping
            ' "C:\Data\Docs" stores "a.txt" as "\Docs\a.txt".
            AddDirectory(directory, directory.Parent, archive)
        End Sub

        Private Shared Sub AddDirectory(ByVal directory As DirectoryInfo, _
                                        ByVal rootDirectory As DirectoryInfo, _
                                        ByVal archive As ZipFile)
            ' Entry names are the full path with the root prefix removed, so they keep the leading
            ' separator that followed the root.
            Dim relativeDirectoryName As String = directory.FullName.Remove(0, rootDirectory.FullName.Length)
            archive.AddDirectory(relativeDirectoryName)

            ' The files of a folder are added before its subfolders are recursed into, depth
            ' first.
            For Each item As FileInfo In directory.GetFiles
                Dim relativeName As String = item.FullName.Remove(0, rootDirectory.FullName.Length)
                archive.Add(item.FullName, relativeName)
            Next

            For Each item As DirectoryInfo In directory.GetDirectories
                AddDirectory(item, rootDirectory, archive)
            Next
        End Sub

        Public Shared Sub Create(ByVal srcFilename As String, _
                                 ByVal zipFileName As String, _
                                 ByVal overwriteZipFile As Boolean)
            If Not File.Exists(srcFilename) Then Exit Sub

            If File.Exists(zipFileName) Then
                If overwriteZipFile Then File.Delete(zipFileName)
            End If

            If Not File.Exists(zipFileName) Then
                'required, as SharpZipLib apparently uses its own FileIO and does not recreate
                'the file as long as it already exists.
                Dim fs As FileStream = Nothing
                fs = File.Create(zipFileName)
                fs.Close()
            End If

            If File.Exists(zipFileName) Then
                Dim archive As ZipFile = Nothing
                Try
                    archive = ZipFile.Create(zipFileName)
                    archive.BeginUpdate()
                    ' No entry name is passed, so the library derives one from the source path.
                    archive.Add(srcFilename)
                Finally
                    If archive IsNot Nothing Then
                        If archive.IsUpdating Then archive.CommitUpdate()
                        archive.Close()
                    End If
                End Try
            End If
        End Sub

        Public Shared Sub Create(ByVal srcFiles As List(Of FileInfo), _
                                 ByVal zipFileName As String, _
                                 ByVal overwriteZipFile As Boolean)
            ' A null or empty list returns before any destination file is touched.
            If srcFiles Is Nothing OrElse srcFiles.Count = 0 Then Exit Sub

            If File.Exists(zipFileName) Then
                If overwriteZipFile Then File.Delete(zipFileName)
            End If

            If Not File.Exists(zipFileName) Then
                'required, as SharpZipLib apparently uses its own FileIO and does not recreate
                'the file as long as it already exists.
                Dim fs As FileStream = Nothing
                fs = File.Create(zipFileName)
                fs.Close()
            End If

            If File.Exists(zipFileName) Then
                Dim archive As ZipFile = Nothing
                Try
                    archive = ZipFile.Create(zipFileName)
                    archive.BeginUpdate()
                    For Each item As FileInfo In srcFiles
                        ' Entries use only the file name, so folder structure is dropped; files
                        ' that do not exist are skipped.
                        If item.Exists Then archive.Add(item.FullName, item.Name)
                    Next
                Finally
                    If archive IsNot Nothing Then
                        If archive.IsUpdating Then archive.CommitUpdate()
                        archive.Close()
                    End If
                End Try
            End If
        End Sub

        Public Shared Sub Extract(ByVal fileName As String, _
                                  ByVal targetDirectory As String)
            If File.Exists(fileName) Then
                Dim fz As New FastZip
                ' The empty filter extracts all entries into targetDirectory; a missing archive
                ' does nothing.
                fz.ExtractZip(fileName, targetDirectory, "")
            End If
        End Sub

    End Class

End Namespace
