Imports CynoDor.Contracts
Imports SD = CynoDor.Project.ManagementData

Partial Public Class ProjektManagementDataStoreBL

    Implements IDisposable

#Region "GetFilePath"

    ''' <summary>
    ''' lsitet alle Treffer ab
    ''' </summary>
    ''' <param name="fileInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFilePath(fileInfo As System.IO.FileInfo) As IEnumerable(Of SD.FilePath)

        ' The whole FilePath table is loaded, so the matching below runs in memory rather than in
        ' the store.
        Dim lstFilePath As List(Of SD.FilePath) = DataStore.FilePath.ToList
        ' The query is lazy over the in-memory list, so each Count or First below runs the filter
        ' again.
        Dim res = From fp In lstFilePath Where fp.NetworkPath IsNot Nothing AndAlso fileInfo.FullName.StartsWith(fp.NetworkPath, StringComparison.OrdinalIgnoreCase) Select fp
        ' The UNC form of the path is tried only when no entry contains the plain path, so plain
        ' matches always win.
        If res.Count = 0 Then
            Dim uncPath As String = Helper.ResolveToUnc(fileInfo.FullName)
            res = From fp In lstFilePath Where fp.NetworkPath IsNot Nothing AndAlso uncPath IsNot Nothing AndAlso uncPath.StartsWith(fp.NetworkPath, StringComparison.OrdinalIgnoreCase) Select fp
        End If

        Return res

    End Function

    ''' <summary>
    ''' get FilePath
    ''' </summary>
    ''' <param name="name">name immer mit \ am Ende!</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFilePath(name As String) As SD.FilePath

        ' The name must match exactly, and the first of any duplicates is returned, or Nothing if
        ' none match.
        Return (From fp In DataStore.FilePath Where fp.Name = name Select fp).FirstOrDefault

    End Function

    ''' <summary>
    ''' get FilePath
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFilePath(ByVal id As Guid) As SD.FilePath

        Return (From fp In DataStore.FilePath Where fp.FilePathID = id Select fp).FirstOrDefault

    End Function

#End Region

#Region "DatabasePath"

    ''' <summary>
    ''' Hinzufügen eines neuen Datenbankpfades
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="serverName"></param>
    ''' <param name="databaseName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddDatabasePath(
                    name As String,
                    serverName As String,
                    databaseName As String) As SD.DatabasePath

        Dim dbPath As SD.DatabasePath = SD.DatabasePath.CreateDatabasePath(Guid.NewGuid, name, serverName, databaseName)
        ' The DSN is set to the same value as the name.
        dbPath.DSN = name

        DataStore.AddToDatabasePath(dbPath)
        ' The entry is saved immediately, so the caller gets a persisted object.
        Me.SaveChanges()

        Return dbPath

    End Function

    ''' <summary>
    '''  als Datenbankpfad anlegen
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="name"></param>
    ''' <param name="serverName"></param>
    ''' <param name="databaseName"></param>
    ''' <param name="databaseType"></param>
    ''' <param name="dsn"></param>
    ''' <param name="username"></param>
    ''' <param name="password"></param>
    ''' <param name="metaData"></param>
    ''' <param name="description"></param>
    ''' <param name="uniqueName">wenn Name nicht vergeben, mit _1 erweitern</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateAndAddDatabasePath(
                        id As Guid,
                        name As String,
                        serverName As String,
                        databaseName As String,
                        databaseType As String,
                        dsn As String,
                        username As String,
                        password As String,
                        metaData As String,
                        description As String,
                        uniqueName As Boolean) As SD.DatabasePath

        If uniqueName Then
            ' The name is replaced by whatever GetNextFreeName returns, checked with the
            ' case-insensitive DatabasePathExists.
            name = GetNextFreeName(name, AddressOf DatabasePathExists)
        End If

        Dim dbPath As SD.DatabasePath = SD.DatabasePath.CreateDatabasePath(id, name, serverName, databaseName)
        dbPath.Type = databaseType
        dbPath.DSN = dsn
        dbPath.UserName = username
        dbPath.Password = password
        dbPath.MetaData = metaData
        dbPath.Description = description

        DataStore.AddToDatabasePath(dbPath)
        ' The entry is saved immediately, so the caller gets a persisted object.
        DataStore.SaveChanges()

        Return dbPath

    End Function

    ''' <summary>
    ''' gibt es den Datenbankpfad schon
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DatabasePathExists(name As String) As Boolean

        ' Names are compared case-insensitively, so "Db" and "DB" count as the same path.
        Return (From db In DataStore.DatabasePath Where db.Name.ToLower = name.ToLower Select db).Any

    End Function

    Public Function GetDatabasePathId(id As Guid) As Guid

        ' The given id comes back unchanged when it is free, otherwise a fresh Guid is returned.
        Return If(DatabasePathIdExists(id), Guid.NewGuid, id)

    End Function

    ''' <summary>
    ''' gibt es die id schon
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DatabasePathIdExists(Id As Guid) As Boolean

        Return (From db In DataStore.DatabasePath Where db.DatabasePathID = Id Select db).Any

    End Function

    Public Function GetFilePathId(id As Guid) As Guid

        ' The given id comes back unchanged when it is free, otherwise a fresh Guid is returned.
        Return If(FilePathIdExists(id), guid.NewGuid, id)


    End Function

    ''' <summary>
    ''' gibt es die id schon
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FilePathIdExists(Id As Guid) As Boolean

        Return (From db In DataStore.FilePath Where db.FilePathID = Id Select db).Any

    End Function

    Public Function GetDatabasePath() As IQueryable(Of SD.DatabasePath)

        ' The query is deferred and sorted by name, so callers can still filter it before it runs.
        Return From fp In Me.DataStore.DatabasePath Order By fp.Name Select fp

    End Function


    ''' <summary>
    ''' get DatabasePath by id
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDatabasePath(id As Guid) As SD.DatabasePath

        Return (From fp In Me.DataStore.DatabasePath Where fp.DatabasePathID = id Select fp).FirstOrDefault

    End Function

    ''' <summary>
    ''' GetDatabase by Name
    ''' </summary>
    ''' <param name="dbName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDatabasePath(dbName As String) As SD.DatabasePath

        Return (From db In Me.DataStore.DatabasePath Where db.Name = dbName Select db).FirstOrDefault

    End Function

    ''' <summary>
    ''' get DatabasePath
    ''' </summary>
    ''' <param name="serverName"></param>
    ''' <param name="dbName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDatabasePath(serverName As String, dbName As String) As SD.DatabasePath

        ' Both the server and the database name must match.
        Return (From db In Me.DataStore.DatabasePath Where db.DatabaseName = dbName And db.ServerName = serverName Select db).FirstOrDefault

    End Function

#End Region

#Region "RootFilePath"

    ''' <summary>
    ''' hat zu 
    ''' </summary>
    ''' <param name="fName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRootFilePath(fName As String) As SD.FilePath

        ' A name rejected by IsNull returns Nothing before FileInfo is built, since FileInfo
        ' throws on a null or empty path.
        If fName.IsNull Then
            Return Nothing
        End If

        Return GetRootFilePath(New System.IO.FileInfo(fName))

    End Function

    ''' <summary>
    ''' </summary>
    ''' <param name="fileInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRootFilePath(fileInfo As System.IO.FileInfo) As SD.FilePath

        Dim filePaths As IEnumerable(Of SD.FilePath) = GetFilePath(fileInfo)

        ' Several matches resolve to the one with the longest NetworkPath, e.g. lengths 12 and 20
        ' pick the 20. On a tie, the first in list order wins.
        If filePaths.Count = 1 Then
            Return filePaths.First
        ElseIf filePaths.Count > 1 Then
            Dim maxLength As Integer = filePaths.Select(Function(fp) fp.NetworkPath.Length).Max
            Return (From f In filePaths Where f.NetworkPath.Length = maxLength Select f).First

        Else
            ' Nothing is returned when neither the plain nor the UNC path matched any entry.
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' relative Path relativ zu FilePath
    ''' </summary>
    ''' <param name="fName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRelativePath(fName As String) As String

        Dim rootFilePath As SD.FilePath = GetRootFilePath(fName)

        Return GetRelativePath(rootFilePath, fName)

    End Function

    ''' <summary>
    ''' gibt den relativen Path relativ zu FilePath zurück
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <param name="fName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRelativePath(filePath As SD.FilePath, fName As String) As String

        If filePath IsNot Nothing Then
            ' The file name goes first and the root's NetworkPath second.
            Return Global.CynoDor.[Shared].Tools.InOut.GetRelativePath(fName, filePath.NetworkPath)
        End If

        ' Nothing is returned when no root was found, including when fName was null.
        Return Nothing

    End Function

#End Region

End Class
