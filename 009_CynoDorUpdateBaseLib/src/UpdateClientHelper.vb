Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports CynoDor.Contracts.Update
Imports CynoDor.Contracts.Update.Model
Imports CynoDor.Shared.Tools
Imports CynoDor.UpdateBaseLib.UpdateService
Imports CynoDor.UpdateBaseLib.ViewModel

''' <summary>
''' Hilfen zu heruntergeladenen Update-Zips (Name nach CommonConfig.QualifiedFileName, z.B.
''' "UpdateProject.Project 64_7.8To8.0.zip"; im Zip der Ordner UpdateFilesFolder und die Metainfo im Ordner
''' UpdateMetaInfoFolder). Genutzt von UpdateWorker und vom UpdateInstaller (006).
''' </summary>
Public Class UpdateClientHelper

    Private Shared ReadOnly _metainfoSerializer As New Lazy(Of XmlSerializer)(Function() New XmlSerializer(GetType(Metainfo), GetType(Metainfo).GetNestedTypes))

    ''' <summary>
    ''' Zielversion aus dem Dateinamen nach ClientConfig.RegexTargetVersion (Groß-/Kleinschreibung egal), ohne
    ''' die ersten RegexPrefixLength Zeichen: "…_7.8ToB8.0.zip" gibt Beta 8.0. Nothing, wenn nichts passt.
    ''' </summary>
    Public Shared Function GetTargetVersionFromFilename(filename As String) As VersionNumber2
        Dim m As Match = Regex.Match(Path.GetFileName(filename), Config.Client.RegexTargetVersion, RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return New VersionNumber2(m.Value.Substring(Config.Client.RegexPrefixLength))
    End Function

    ''' <summary>
    ''' Die erste XML-Datei im Metainfo-Ordner des Zips; Nothing, wenn das Zip keine enthält.
    ''' </summary>
    Public Shared Function GetMetaInfoFromZipFile(zipFile As String) As Metainfo
        Dim folder As String = Config.Client.UpdateMetaInfoFolder.TrimEnd("/"c, "\"c) & "/"
        Dim entry As String = Zip.GetFilenames(zipFile, Function(f) f.StartsWithIC(folder) AndAlso f.EndsWithIC(".xml")).FirstOrDefault
        If entry Is Nothing Then Return Nothing
        Using stream As MemoryStream = Zip.ExtractAsStream(zipFile, entry, Nothing)
            stream.Position = 0
            Return CType(_metainfoSerializer.Value.Deserialize(stream), Metainfo)
        End Using
    End Function

    ''' <summary>
    ''' Die heruntergeladenen Zips einer Komponente (im Download-Verzeichnis, Name mit Komponente bzw. bei
    ''' kundenspezifischen Komponenten mit der Kunden-ID), die neueste Version zuerst.
    ''' </summary>
    Public Shared Function GetUpdateinfosByDownloadedZipfiles(component As ComponentConfig, customerId As String) As UpdateInfoModelCollection
        Dim result As New UpdateInfoModelCollection
        Dim directory As String = Config.Client.GetDownloadDirectory(component.Name)
        If Not IO.Directory.Exists(directory) Then Return result

        Dim pattern As String
        If component.IsClientSpecific Then
            pattern = Config.Client.GetFullyQualifiedFileName(Nothing, Config.Client.ZipFileBaseName, component.AppName, New Guid(customerId), "*", "*", "zip")
        Else
            pattern = Config.Client.GetFullyQualifiedFileName(Nothing, Config.Client.ZipFileBaseName, component.AppName, component.Name, "*", "*", "zip")
        End If

        Dim zips = From f In IO.Directory.GetFiles(directory, pattern)
                   Let version = GetTargetVersionFromFilename(f)
                   Where version IsNot Nothing
                   Order By version.Major Descending, version.Minor Descending, version.Revision Descending, version.Build Descending
        For Each zf In zips
            Dim m As Metainfo = GetMetaInfoFromZipFile(zf.f)
            result.Add(New UpdateInfoModel(component.AppName, component.Name, zf.version, New FileInfo(zf.f).ToSizeText, If(m Is Nothing, Nothing, m.MessageTip), component.Title, Path.GetFileName(zf.f)) With {
                .FullFilename = zf.f,
                .FileState = UpdateFileStates.FullFileIsAvailable
            })
        Next
        Return result
    End Function

End Class
