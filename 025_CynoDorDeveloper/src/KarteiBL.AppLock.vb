' Fills an empty primary key of the current dialog record with an automatic value, and runs a
' file-based application lock kept next to the configuration file. CheckPrimaryKeyValue takes the
' next key from the table, or from a ".key" counter file when the MapInfo table is read-only.
' InitApplicationLock sets MustUseApplicationLock once. SetApplicationLock then opens
' "<appName>.lock" exclusively, retries every 25 ms, and writes or blanks the computer name
' through ReadLockFile and WriteLockFile. The flags AppLockInit, AppLockFetch and AppLockSave
' record which caller holds the lock, so a nested caller does not rewrite the file.
Imports System.IO
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Contracts.Gis
Imports CynoDor.Extensions
Imports Gcf = CynoDor.Project.ManagementData.Config.Gcf

Partial Public Class KarteiBL
    Implements CynoDor.Contracts.Developer.IKarteiBl

#Region "Events"
    Public Event AddNewDialogBoxValue As CynoDor.Contracts.Developer.IKarteiBl.AddNewDialogBoxValueEventHandler Implements CynoDor.Contracts.Developer.IKarteiBl.AddNewDialogBoxValue
#End Region

#Region "Application-Sperre"


#End Region

#Region "AutoKeys"
    ''' <summary>
    ''' Does nothing in read-only mode, without a configured key column, or when row 0 already has a
    ''' key other than "" or "0".
    ''' </summary>
    Private Sub CheckPrimaryKeyValue(selNameCurrent As String)
        If IsReadOnly = True Then
            Exit Sub
        End If
        Dim KeyColumnName As String = (DlgInfo.Schluesselspalte)
        If KeyColumnName <> "" Then
            Dim NewAutoValue As String = CStr(DataGis.Table(selNameCurrent).GetRawValue(KeyColumnName, 0))
            If NewAutoValue = "" OrElse NewAutoValue = "0" Then
                Dim t = DataGis.Table(DlgInfo.Tabelle)
                If t.TableType = IGis.TableType.MapInfoTable AndAlso DataGis.ToMiDataGis().Table(DlgInfo.Tabelle).ToMiTable()?.TabType = CynoDor.Gis.MapInfo.Data.TableInfo.TabInfoType.TAB_INFO_READONLY Then
                    ' The counter file sits beside the configuration, e.g. configuration directory
                    ' C:\x with file name app.gcf gives C:\x\app.key.
                    Dim ikyFile As String = Path.Combine(Path.GetDirectoryName(Gcf.Path), $"{Path.GetFileNameWithoutExtension(Gcf.FileName)}.key")
                    If File.Exists(ikyFile) = False Then
                        NewAutoValue = t.Column(KeyColumnName).GetAutoValue()
                        File.WriteAllText(ikyFile, NewAutoValue)
                    Else
                        NewAutoValue = File.ReadAllText(ikyFile)
                        Dim x As Integer
                        ' TryParse leaves x at 0 on failure, so a file holding "41" yields and
                        ' stores "42", while text or a value of 0 or less falls back to
                        ' GetAutoValue.
                        Integer.TryParse(NewAutoValue, x)
                        If x > 0 Then
                            x = x + 1
                            NewAutoValue = CStr(x)
                        Else
                            NewAutoValue = t.Column(KeyColumnName).GetAutoValue()
                        End If
                        File.WriteAllText(ikyFile, NewAutoValue)
                    End If
                Else
                    NewAutoValue = t.Column(KeyColumnName).GetAutoValue()
                End If
                If NewAutoValue.IsNotEmpty Then
                    ' If UpdateWithValue throws, the exception propagates after Rollback and
                    ' NewAutoKeyValueSet is not raised.
                    Try
                        DataGis.Table(selNameCurrent).Column(KeyColumnName).UpdateWithValue(NewAutoValue)
                        t.Commit()
                    Finally
                        t.Rollback()
                    End Try
                    RaiseEvent NewAutoKeyValueSet()
                End If
            End If
        End If
    End Sub
#End Region

#Region "AppLock"
    ''' <summary>
    ''' Locking is switched off by the configuration, by the Gds and Projekte GIS types, or by a
    ''' read-only MapInfo base table. Errors in the MapInfo check are swallowed. Otherwise it is
    ''' switched on only if some dialog is writable; if all dialogs are read-only, the flag keeps
    ''' its previous value.
    ''' </summary>
    Private Sub InitApplicationLock()
        If Gcf.IsNotNull() Then
            If Gcf.UseApplicationLock = False Then
                MustUseApplicationLock = False
                Exit Sub
            End If
        End If
        Select Case DataGis.GisType
            Case IGis.GisType.Gds
                MustUseApplicationLock = False
                Exit Sub
            Case IGis.GisType.Projekte
                MustUseApplicationLock = False
                Exit Sub
            Case IGis.GisType.MapInfo
                Try
                    Dim mid = CType(DataGis, CynoDor.Gis.MapInfo.Data)
                    Dim bt As String = MainGis.GisData.Selection.BaseTableName
                    ' ConvertTo returns -1 when the MapInfo result is not an integer, so an
                    ' unreadable table type counts as not read-only.
                    If bt.IsNotEmpty AndAlso mid.MiEval($"TableInfo({bt}, 3)").ConvertTo(Of Integer)(-1) = CynoDor.Gis.MapInfo.Data.TableInfo.TabInfoType.TAB_INFO_READONLY Then
                        MustUseApplicationLock = False
                        Exit Sub
                    End If
                Catch ex As Exception
                End Try
        End Select
        'wenn in GCF alle Dialoge nur Lesen sind, kann auch kein Sperren notwendig sein
        For Each di In Gcf.GetDialogInfos
            If di.NurLesen = False Then
                MustUseApplicationLock = True
                Exit Sub
            End If
        Next
    End Sub

    Private Function SetApplicationLock(lock As Boolean, lockSender As AppLockSender) As Boolean
        Return SetApplicationLock(lock, lockSender, Nothing)
    End Function

    ''' <summary>
    ''' Returns True at once when there is no configuration path or no lock is needed.
    ''' </summary>
    Private Function SetApplicationLock(lock As Boolean, lockSender As AppLockSender, fehler As Exception) As Boolean
        Dim result As Boolean = False
        If Gcf.Path.IsNotNull AndAlso MustUseApplicationLock Then
            Dim appName As String = Me.GetApplicationInfo().Name
            If appName.IsEmpty Then
                appName = Gcf.AppName
            End If
            Dim lckPath As String = Path.Combine(Path.GetDirectoryName(Gcf.Path), $"{appName}.lock")
            Dim msg As String = String.Format(CynoDor.Resources.Resources.WRN_0060, Environment.NewLine) ' es konnte nicht gesperrt werden betroffen ist ...
            Dim again As Boolean = True ' es soll noch einmal versucht werden die Ressouce zu bekommen
            Dim intervalCounter As Integer = 0 ' Zaehler wie oft bereits gesperrt werden sollte
            While (again)
                intervalCounter += 1
                ' Only acquiring gives up, on the tenth attempt (about 10 x 25 ms of waiting);
                ' releasing retries until the file can be opened.
                If lock AndAlso intervalCounter > 10 Then
                    ' Sperren-Versuche sind laenger als (10 x 25ms)
                    again = False
                End If
                Try
                    ' FileShare.None makes the open itself the mutual exclusion, because another
                    ' holder makes this constructor throw, which the Catch turns into a retry.
                    Using lockFS = New FileStream(lckPath, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
                        ' GetApplicationLock returns True when another computer's name is in the
                        ' file, so acquiring proceeds only without such a foreign entry, while
                        ' releasing always proceeds.
                        If lock = False OrElse Not GetApplicationLock(lockFS) Then
                            Select Case lockSender
                                Case AppLockSender.InitBL
                                    WriteLockFile(lockFS, lock)
                                    AppLockInit = lock
                                Case AppLockSender.FetchRec
                                    ' The file is written only when neither of the other two
                                    ' callers holds the lock, so a nested fetch or save neither
                                    ' overwrites nor blanks it.
                                    If AppLockInit = False AndAlso AppLockSave = False Then
                                        WriteLockFile(lockFS, lock)
                                    End If
                                    AppLockFetch = lock
                                Case AppLockSender.SaveData
                                    If AppLockInit = False AndAlso AppLockFetch = False Then
                                        WriteLockFile(lockFS, lock)
                                    End If
                                    AppLockSave = lock
                            End Select
                            again = False
                            result = True
                        End If
                        If result = False Then
                            ' Routes a refused lock into the same retry path as a failed open.
                            Throw New Exception()
                        End If
                    End Using
                Catch hex As Exception
                    ' After the last attempt, the resource message is raised as an InfoException,
                    ' prefixed with the message of any passed error.
                    If again = True Then
                        System.Threading.Thread.Sleep(25)
                    Else
                        If fehler.IsNotNull Then
                            msg = $"{fehler.Message}{Environment.NewLine}{msg}"
                        End If
                        Throw New CynoDor.Shared.Error.InfoException(msg)
                    End If
                End Try
            End While
        Else
            result = True
        End If
        ' A passed error is rethrown only after the lock was set or released.
        If fehler.IsNotNull() Then
            Throw fehler
        End If
        Return result
    End Function

    Private Function GetApplicationLock(ByRef fs As FileStream) As Boolean
        ' Reports a foreign lock only while this instance holds none of its own lock flags.
        If AppLockInit = False AndAlso AppLockFetch = False AndAlso AppLockSave = False AndAlso _AppLockBase = False AndAlso ReadLockFile(fs) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True means the first line names a different computer. A missing line, a blank line or this
    ''' computer's name gives False, and a read failure counts as locked.
    ''' </summary>
    Private Function ReadLockFile(ByRef fs As FileStream) As Boolean
        Try
            fs.Position = 0
            ' The reader is not disposed, so fs stays open for a later WriteLockFile.
            Dim reader As New StreamReader(fs, System.Text.Encoding.GetEncoding("Windows-1252"))
            Dim ln As String = reader.ReadLine()
            If ln.IsNull() OrElse ln.Trim = "" Then
                Return False
            ElseIf ln.Trim = ComputerName Then
                'Kann kein Fremdsperren anhand der Datei feststellen,
                'da das zu löschenden Lock mit dem aktuellen ComputerNamen überschrieben werden müsste
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Overwrites from position 0 without truncating, either with 52 spaces or with the name plus
    ''' 36 spaces. For example, a 20-character name writes 56 characters, and ReadLockFile trims the
    ''' padding.
    ''' </summary>
    Private Sub WriteLockFile(ByRef fs As FileStream, value As Boolean)
        Dim bValue As Boolean = True
        Dim writer As TextWriter = Nothing
        Dim streamWriter As StreamWriter = Nothing

        Try
            fs.Position = 0
            streamWriter = New StreamWriter(fs, System.Text.Encoding.GetEncoding("Windows-1252"))
            writer = TextWriter.Synchronized(streamWriter)

            Select Case (value)
                Case False
                    writer.Write("                                                    ")
                Case bValue
                    writer.Write(ComputerName & "                                    ")
            End Select
        Finally
            ' Closing the writers also closes the underlying FileStream, so the Using in
            ' SetApplicationLock disposes an already closed stream.
            writer.Close()
            streamWriter.Close()
        End Try
    End Sub
#End Region

End Class
