' Assigns automatic primary-key values to new records and manages a file-based application lock so
' that only one computer at a time can edit through this class. CheckPrimaryKeyValue fills an
' empty or zero key from the key column's auto value or from a counter file next to the
' configuration file. InitApplicationLock decides whether locking applies. SetApplicationLock then
' opens a shared .lock file exclusively, checks it through GetApplicationLock and ReadLockFile,
' and records the owner with WriteLockFile. The init, fetch and save flags record which stage
' holds the lock, and the fetch and save stages write the file only when neither of the other two
' stages holds it.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Extensions

Namespace Developer

    Partial Public Class KarteiBL
        Implements Contracts.Developer.IKarteiBl

        ''' <summary>
        ''' Runs only for editable dialogs with a configured key column, and acts only when row 0 of
        ''' the current selection has an empty or "0" key.
        ''' </summary>
        Private Sub CheckPrimaryKeyValue(selNameCurrent As String)
            If IsReadOnly Then Return
            Dim spalte As String = DlgInfo.Schluesselspalte
            If String.IsNullOrEmpty(spalte) Then Return

            Dim key As String = CStr(DataGis.Table(selNameCurrent).GetRawValue(spalte, 0))
            If key = "" OrElse key = "0" Then
                Dim t As IGisData.ITable = DataGis.Table(DlgInfo.Tabelle)

                ' For a read-only MapInfo query table, keys come from a counter file in the
                ' configuration file's folder, named after the configuration file with a ".key"
                ' extension, so each new record continues from the last stored value.
                If t.TableType = IGis.TableType.Read_Only AndAlso DataGis.ToMIDataGis().Table(DlgInfo.Tabelle).
                    ToMiTable()?.TabType = Gis.MapInfo.Data.TableInfo.TabInfoType.QUERY Then
                    Dim path As String = IO.Path.Combine(IO.Path.GetDirectoryName(Gcf.Path), String.Concat(IO.Path.GetFileNameWithoutExtension(Gcf.FileName), ".key"))
                    If Not IO.File.Exists(path) Then
                        'we have to create this key file
                        key = t.Column(spalte).GetAutoValue()
                        IO.File.WriteAllText(path, key)
                    Else
                        key = IO.File.ReadAllText(path)
                        'we must check if the value is a nummeric value
                        Dim k As Integer
                        ' If the file holds "41", TryParse gives 41 and the key written back is
                        ' "42". If it holds "MMT0001", TryParse fails, k stays 0, and the column's
                        ' auto value is used instead.
                        Integer.TryParse(key, k)
                        If k > 0 Then
                            k += 1
                            key = CStr(k)
                        Else
                            'Wenn es zum Beispiel 'MMT0001' ist, muss entsprechend ein neue Zähler angehängt werden 'MMT0002'
                            key = t.Column(spalte).GetAutoValue()
                        End If
                        IO.File.WriteAllText(path, key)
                    End If
                Else
                    key = t.Column(spalte).GetAutoValue()
                End If

                ' If the auto value is empty, the record is left unchanged and no event is raised.
                If key.IsNotEmpty Then
                    ' The Finally block calls Rollback on t after a successful Commit as well. If
                    ' the update or the commit throws, the exception still propagates after the
                    ' rollback.
                    Try
                        DataGis.Table(selNameCurrent).Column(spalte).UpdateWithValue(key)
                        t.Commit()
                    Finally
                        t.Rollback()
                    End Try
                    RaiseEvent NewAutoKeyValueSet()
                End If
            End If
        End Sub

#Region "Application Lock"

        Private Sub InitApplicationLock()
            Dim diaInfos() As GcfDialogInfo
            ' AndAlso binds tighter than OrElse, so the test reads as (Gcf set and lock disabled)
            ' or query layer. A Nothing Gcf does not by itself turn locking off here.
            If _
                Gcf.IsNotNull AndAlso Not Gcf.UseApplicationLock OrElse
                DataGis.GisType = IGis.GisType.QueryLayer Then
                Me.MustUseApplicationLock = False
                Return
            ElseIf DataGis.GisType = IGis.GisType.RasterLayer Then
                Me.MustUseApplicationLock = False
                Return
            ElseIf DataGis.GisType = IGis.GisType.GeoMap Then
                Try
                    Dim dg As Gis.MapInfo.Data = CType(Me.DataGis, Gis.MapInfo.Data)
                    Dim basetable As String = Me.MainGis.GisData.Selection.BaseTableName
                    If basetable.IsNotEmpty() Then
                        ' Asks MapInfo for the type of the selection's base table. A result that
                        ' cannot be converted becomes -1 and never matches QUERY. Any exception in
                        ' this check is swallowed, and the code falls through to the dialog check.
                        Dim tabType As Integer = dg.MiEval("TableInfo(" & basetable & ", 3)").ConvertTo(-1)
                        If tabType = Gis.MapInfo.Data.TableInfo.TabInfoType.QUERY Then
                            Me.MustUseApplicationLock = False
                            Return
                        End If
                    End If

                Catch ex As Exception

                End Try
            End If

            ' Any dialog not flagged NurLesen turns locking on. If every dialog is NurLesen,
            ' MustUseApplicationLock keeps whatever value it already had.
            diaInfos = Me.Gcf.GetDialogInfos()
            For Each diainfo As GcfDialogInfo In diaInfos
                If Not diainfo.NurLesen Then
                    Me.MustUseApplicationLock = True
                    Return
                End If
            Next
        End Sub
        ''' <summary>
        ''' this method distributes each lock to the corresponding method
        ''' this solution has to be used, cause this class is used in every application,
        ''' but has to block in maintain applications
        ''' </summary>
        Private Function SetApplicationLock(lock As Boolean, lockSender As AppLockSender) As Boolean
            ' Passes no pending exception, so a failure surfaces only as the lock warning.
            Return Me.SetApplicationLock(lock, lockSender, Nothing)
        End Function
        ''' <summary>
        ''' this method distributes each lock to the corresponding method
        ''' this solution has to be used, cause this class is used in every application,
        ''' but has to block in maintain applications
        ''' </summary>
        Private Function SetApplicationLock(lock As Boolean, lockSender As AppLockSender, fehler As Exception) As Boolean
            ' If Gcf.Path is Nothing or locking is not required, the method succeeds without
            ' touching any file.
            Dim state As Boolean = False
            If Me.Gcf.Path.IsNotNull AndAlso Me.MustUseApplicationLock Then
                Dim appName As String = Me.GetApplicationInfo.Name
                If appName.IsEmpty Then appName = Me.Gcf.AppName
                Dim fiName As String = IO.Path.Combine(IO.Path.GetDirectoryName(Me.Gcf.Path), appName & ".lock")
                Dim msg As String = String.Format(CynoDor.Resources.Resources.WRN_0060, Environment.NewLine)
                Dim run As Boolean = True
                Dim counter As Integer = 0
                While run
                    counter += 1
                    ' When locking, attempts 1 to 10 may retry and the 11th attempt is final,
                    ' which gives about 10 × 25 ms = 250 ms of waiting. When unlocking, run is
                    ' never cleared this way, so the loop keeps retrying until the file opens.
                    If [lock] AndAlso counter > 10 Then
                        run = False
                    End If
                    Try
                        ' FileShare.None makes the open fail while another process has the file
                        ' open. That failure lands in the Catch block and causes a retry.
                        Using fs As New IO.FileStream(fiName, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.None)
                            ' Releasing is always allowed. Taking the lock is refused only when
                            ' GetApplicationLock reports another computer's name in the file.
                            If (Not [lock] OrElse Not Me.GetApplicationLock(fs)) Then
                                'it is possible to change the lock state
                                Select Case lockSender
                                    Case AppLockSender.InitBL
                                        '______________________________________________________
                                        'this method call is closing the connection
                                        'and that will is resetting all properties
                                        'so the next step is, defined the test abort here
                                        Me.WriteLockFile(fs, [lock])
                                        Me.AppLockInit = [lock]
                                    Case AppLockSender.FetchRec
                                        ' While the init or save stage holds the file, fetch only
                                        ' updates its own flag, so releasing fetch cannot blank
                                        ' out a lock those stages still need.
                                        If Not Me.AppLockInit AndAlso Not AppLockSave Then
                                            Me.WriteLockFile(fs, [lock])
                                        End If
                                        Me.AppLockFetch = [lock]
                                    Case AppLockSender.SaveData
                                        If Not Me.AppLockInit AndAlso Not Me.AppLockFetch Then
                                            Me.WriteLockFile(fs, [lock])
                                        End If
                                        Me.AppLockSave = [lock]
                                End Select
                                run = False
                                state = True
                            End If
                            ' A refusal is turned into an exception so that it follows the same
                            ' retry-and-give-up path as a failed open.
                            If Not state Then
                                Throw New Exception
                            End If
                        End Using
                    Catch ex As Exception
                        If run Then
                            System.Threading.Thread.Sleep(25)
                        Else
                            ' When giving up, the caller's exception message is placed before the
                            ' warning text.
                            If fehler.IsNotNull Then msg = String.Format("{0}{1}{2}", fehler.Message, Environment.NewLine, msg)
                            Throw New CynoDor.Shared.Error.InfoException(msg)
                        End If
                    End Try

                End While
            Else
                state = True
            End If
            ' After a successful lock change, the passed exception is rethrown. This lets a caller
            ' release the lock during error handling and still keep the original error.
            If fehler.IsNotNull Then Throw fehler
            Return state
        End Function
        ''' <summary>
        ''' Returns True only when this instance holds no stage flag and the file names another
        ''' computer. While any flag is set, the file is not read at all.
        ''' </summary>
        Private Function GetApplicationLock(ByRef fs As IO.FileStream) As Boolean
            'this method is used for dialog behaviours only
            'so the lock in dialogs can not be initializised
            If Not Me.AppLockInit AndAlso
                    Not Me.AppLockFetch AndAlso
                    Not Me.AppLockSave AndAlso
                    Not Me._AppLockBase AndAlso Me.ReadLockFile(fs) Then Return True
            Return False
        End Function
        Private Function ReadLockFile(ByRef fs As IO.FileStream) As Boolean
            Try
                fs.Position = 0
                ' Uses Windows-1252, the same encoding WriteLockFile uses, and looks only at the
                ' first line.
                Dim sread = New IO.StreamReader(fs, System.Text.Encoding.GetEncoding("Windows-1252"))
                Dim value As String = sread.ReadLine
                ' An empty line, whitespace or this computer's own name means the lock is free or
                ' already ours. Any other content, and any read error, counts as locked.
                If value.IsNull OrElse value.Trim = "" OrElse value.Trim = Me.ComputerName Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                Return True
            End Try
        End Function
        Private Sub WriteLockFile(ByRef fs As IO.FileStream, value As Boolean)
            Dim swriter As System.IO.StreamWriter = Nothing
            Dim writer As System.IO.TextWriter = Nothing
            Dim state As Boolean = True
            Try
                ' The file is never truncated, so both values are padded with spaces to overwrite
                ' older content from position 0. ReadLockFile trims that padding away.
                fs.Position = 0
                swriter = New IO.StreamWriter(fs, System.Text.Encoding.GetEncoding("Windows-1252"))
                writer = System.IO.TextWriter.Synchronized(swriter)
                Select Case value
                    Case False
                        writer.Write("                                                    ")
                    ' state is True at this point, so this case handles value = True.
                    Case state
                        writer.Write(Me.ComputerName & "                                    ")
                End Select
            Finally
                ' Closing the writers also closes fs, so this call must be the caller's last use
                ' of the stream. The Using block in SetApplicationLock only disposes it again.
                writer.Close()
                swriter.Close()
            End Try
        End Sub

#End Region


        ''' <summary>
        ''' Interface event required by IKarteiBl. Nothing in this code raises it.
        ''' </summary>
        Public Event AddNewDialogBoxValue As Contracts.Developer.IKarteiBl.AddNewDialogBoxValueEventHandler Implements Contracts.Developer.IKarteiBl.AddNewDialogBoxValue
    End Class

End Namespace
