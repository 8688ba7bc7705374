' Tracks synchronisation jobs in a Synchronisation table on a SQL Server database built from the
' application's database settings. The constructor loads the whole table into a cached DataTable.
' CreateNewSyncManagerRow reserves the next SyncID behind a lock file, writes that row, reloads
' the cache and returns a SyncManagerRow wrapper for it. Edits made through SyncManagerRow
' properties change only the cached rows and reach the database when SaveChanges runs.
' GetDefaultPath, the id lookups and the delete rule all read the cache, so they see rows saved
' elsewhere only after a reload.
Option Explicit On
Imports CynoDor.Shared
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.Data
Imports CynoDor.Data.ADO
Imports CynoDor.Data.SqlServer
Imports System.IO

Namespace Global.CynoDor.Data.Tables.User
    ''' <summary>
    ''' Hier werden Einträge zu den Synchronisationsaufträgen getracket
    ''' </summary>
    ''' <remarks>
    ''' veraltet, migriert nach sqlserver
    ''' Klasse um den Export einzupflegen
    ''' </remarks>
    Public Class Syncronisationsverwaltung

#Region "Constants"

        'Tabelle für statistische Infos über derAuftraege
        Public Const TableName As String = "Synchronisation"
        ''' <summary>
        ''' These are SQL column names; the filter, sort and Compute expressions below spell SyncID,
        ''' Group and ExportDate literally, so changing a constant alone does not change those
        ''' expressions.
        ''' </summary>
        Public Const ColAuftragsnr As String = "SyncID"
        Public Const ColExportDatum As String = "ExportDate"
        Public Const ColExportZeit As String = "ExportTime"
        Public Const ColVerzeichnis As String = "Folder"
        Public Const ColBeschreibung As String = "Description"
        Public Const ColGruppe As String = "Group"
        Public Const ColUsername As String = "UserName"
        Public Const ColImportDatum As String = "ImportDate"

        'Spaltennamen, wie sie das Grid des Synchronisationsmanagers (SynchronControl) anspricht
        Public NotInheritable Class ColNames
            ''' <summary>
            ''' Aliases only: each value equals the matching Col constant, so the grid and this
            ''' class address the same columns.
            ''' </summary>
            Public Const SyncID As String = ColAuftragsnr
            Public Const ExportDate As String = ColExportDatum
            Public Const ExportTime As String = ColExportZeit
            Public Const Folder As String = ColVerzeichnis
            Public Const Description As String = ColBeschreibung
            Public Const Group As String = ColGruppe
            Public Const UserName As String = ColUsername
            Public Const ImportDate As String = ColImportDatum
        End Class

#End Region

#Region "Private members"
        ''' <summary>
        ''' Created once in the constructor; CreateNewSyncManagerRow uses a second database object
        ''' from GetSyncDb for its write.
        ''' </summary>
        Private ReadOnly _syncDatabase As CynoDor.Contracts.Data.IDatabase
        Private _syncDataTable As DataTable
        ''' <summary>
        ''' Becomes True only when both creating the database object and loading the table
        ''' succeeded.
        ''' </summary>
        Private _synctabExists As Boolean = False


#End Region

#Region "Structures"
        Public Structure SyncVerwaltungDataStruct
            Dim Auftragsid As Long
            Dim ExportDatum As DateTime
            Dim ExportZeit As String
            Dim Exportverzeichnis As String
            Dim Beschreibung As String
            Dim Gruppe As String
            Dim UserName As String
            Dim ImportDatum As DateTime
        End Structure

        Public Structure SynchronDataAndObj
            Public SynchronizeDt As Syncronisationsverwaltung
            Public SynchronizeDataStruct As SyncVerwaltungDataStruct
        End Structure
#End Region

#Region "Public properties"
        Friend ReadOnly Property SyncTableExists() As Boolean
            Get
                Return _synctabExists
            End Get
        End Property


        Public ReadOnly Property SyncManagerDatatable As DataTable
            Get
                Return Me._syncDataTable
            End Get
        End Property

#End Region

#Region "Construction"

        Public Sub New()
            ' Failures are written to the protocol and swallowed, so an instance can exist with no
            ' database or table loaded; SyncTableExists reports which case applies.
            Try
                Me._syncDatabase = GetSyncDb()

                OpenSyncTabelle()
                _synctabExists = True
            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Protocol.Write(ex)
            End Try
        End Sub
#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Reloads the cache from the database; the constructor calls it, and so does
        ''' CreateNewSyncManagerRow after each insert so the lookup can find the new SyncID.
        ''' </summary>
        Private Sub OpenSyncTabelle()
            _syncDataTable = _syncDatabase.GetDataTable(TableName)
        End Sub

        Public Sub SaveChanges()
            ' Skips the database round trip when nothing in the cached table has changed.
            If DataTools.DataTableHasChanges(Me._syncDataTable) Then
                _syncDatabase.UpdateDataTable(Me._syncDataTable)
            End If
        End Sub

        Public Function GetDefaultPath(ByVal gruppe As String) As String
            'zuletzt exportierter Pfad für die angegebene Gruppe
            Dim myView As DataView = New DataView(Me._syncDataTable)

            Dim rowFilter As String = Nothing
            GetDefaultPath = ""
            rowFilter = "Group = " & CynoDor.Data.ADO.Tools.HQ(gruppe)
            myView.RowFilter = rowFilter
            If myView.Count > 0 Then
                ' Sorting is applied after filtering, so row 0 is the group's newest ExportDate
                ' and its folder is returned as the default.
                myView.Sort = "ExportDate DESC"
                GetDefaultPath = DataTools.GetTrimmedRecValueS(myView(0).Row, ColVerzeichnis)
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing and sets msg to a warning resource text when the lock file cannot be
        ''' opened; otherwise it inserts a row holding only the new id and returns the wrapper for
        ''' it.
        ''' </summary>
        Public Function CreateNewSyncManagerRow(ByRef msg As String) As SyncManagerRow
            Dim lockFileCreated As Boolean = False
            Dim sw As StreamWriter = Nothing
            Dim syncId As Integer

            ' The lock file lives in the application folder, so only callers sharing that folder
            ' serialise on it.
            Dim lockFile As String = Path.Combine(ApplicationInfoDev.GetInfo.AppPath, "UserSync.lock")
            Try
                'Überprüfen ob fremder Zugriff auf die Lock-Datei stattfindet
                For i = 0 To 100 'versuche wiederholt die Lock-Datei anzulegen
                    ' Up to 101 attempts are made with a short pause after each failed one; a
                    ' failed open is swallowed and retried.
                    Try
                        ' Opening with append False truncates the file, and while this writer
                        ' stays open other attempts to open it fail and retry.
                        sw = New StreamWriter(lockFile, False)
                        sw.WriteLine("1")
                        lockFileCreated = True
                        Exit For
                    Catch ex As Exception
                        ' A 50 ms pause after each failure; 101 attempts give about 5 seconds of
                        ' waiting before giving up.
                        System.Threading.Thread.Sleep(50)
                    End Try
                    If sw IsNot Nothing Then
                        sw.Close()
                    End If

                Next

                If Not lockFileCreated Then
                    'die Lock-Datei konnte nicht angelegt werden
                    msg = CynoDor.Resources.Resources.WRN_0097
                    Return Nothing
                End If

                ' Reads the table fresh instead of using the cache, so the new id also counts rows
                ' that other users saved meanwhile.
                Dim tab = _syncDatabase.GetDataTable(TableName)
                If tab.Rows.Count > 0 Then
                    ' The new id is the column maximum plus 1; for example, existing ids 3, 7 and
                    ' 12 give 13, and an empty table starts at 1.
                    syncId = CInt(tab.Compute("Max(SyncID)", "")) + 1
                Else
                    syncId = 1
                End If

                Dim row = tab.NewRow
                row.Item(ColAuftragsnr) = syncId
                tab.Rows.Add(row)
                ' The row is written while the lock file is still held, so a second caller cannot
                ' compute the same id before this row exists.
                GetSyncDb.UpdateDataTable(tab)

            Finally
                ' Closing the writer releases the lock for the next caller; the file itself stays
                ' on disk.
                If sw IsNot Nothing Then
                    sw.Close()
                End If
            End Try

            ' The reload lets SelectSyncDataTableRowById see the row just inserted; if that row is
            ' not found, the caller gets Nothing.
            Me.OpenSyncTabelle()
            Return GetSyncManagerRowBySyncId(syncId)

        End Function

        Private Function GetSyncDb() As Contracts.Data.IDatabase
            ' DirectCast requires DbConfig to be the SqlServer settings type; any other
            ' configuration type throws InvalidCastException.
            Return New SqlDatabase(DirectCast(ApplicationInfoDev.GetInfo.DbConfig, CynoDor.Project.Management.Shared.Serializer.SqlServer).ToSqlServerSettings)
        End Function

        ''' <summary>
        ''' Returns Nothing when no row has the id; a duplicated id throws from
        ''' SelectSyncDataTableRowById.
        ''' </summary>
        Friend Function GetSyncManagerRowBySyncId(ByVal syncId As Long) As SyncManagerRow
            Dim result As SyncManagerRow = Nothing
            Dim row As DataRow = SelectSyncDataTableRowById(syncId)
            If row IsNot Nothing Then
                result = New SyncManagerRow(row, Me._syncDataTable)
            End If

            Return result
        End Function

        Private Function SelectSyncDataTableRowById(ByVal syncId As Long) As DataRow
            Dim result As DataRow = Nothing
            Dim view As DataView = New DataView(Me._syncDataTable) With
                 {
                    .RowFilter = "SyncID = " & syncId
                 }
            If view.Count > 0 Then
                ' Two or more rows with one SyncID raise a WarningException formatted with the id,
                ' instead of picking one of them.
                If view.Count > 1 Then
                    Throw New CynoDor.Shared.Error.WarningException(String.Format(CynoDor.Resources.Resources.WRN_0098, syncId))
                End If

                result = view(0).Row
            End If

            Return result
        End Function

        Public Sub DeleteSynManagerRowBySyncId(ByVal syncId As Long)
            Dim row As DataRow = SelectSyncDataTableRowById(syncId)
            If row IsNot Nothing Then

                'Prüfen ob der Eintrag gelöscht werden soll
                Dim ImportDate As Date
                ' ImportDate still holds the default Date here, so CompareDate is that default's
                ' short-date text, and compareValue starts out equal to it.
                Dim CompareDate = ImportDate.ToShortDateString
                Dim compareValue = CompareDate

                If Not IsDBNull(row(ColImportDatum)) Then
                    ImportDate = row(ColImportDatum)
                    compareValue = ImportDate.ToShortDateString
                End If
                'prüfen ob Kriterien erfüllt sind, sonst nicht löschen (löschen ist bei einer massive solution nicht gewünscht)
                'Wenn ImportDatum leer ist und ExportDatum vorhanden, dann noch nicht löschen
                If CompareDate <> compareValue Or IsDBNull(row(ColExportDatum)) Then
                    ' The row is deleted when an import date is set and differs from the default,
                    ' or when there is no export date; a row that was exported but never imported
                    ' is kept.
                    row.Delete()
                    ' Writes the deletion at once through SaveChanges, which also saves any other
                    ' pending edits in the cached table.
                    Me.SaveChanges()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Wraps one row of the owner's cached table; setters write into that row only, and nothing
        ''' is saved until the owner's SaveChanges runs.
        ''' </summary>
        Public Class SyncManagerRow

            Private ReadOnly _dataRow As DataRow
            Private ReadOnly _syncVerwaltungDt As DataTable

            Friend Sub New(ByRef dtRow As DataRow, ByRef dt As DataTable)
                _dataRow = dtRow
                _syncVerwaltungDt = dt
            End Sub

            Friend Sub Insert()
                ' Rows.Add throws for a row that already belongs to a table, so this works only
                ' for a detached row.
                Me._syncVerwaltungDt.Rows.Add(Me._dataRow)
            End Sub

            Public ReadOnly Property SyncId As Integer
                Get
                    Return DataTools.GetRecValueI(_dataRow, ColAuftragsnr)
                End Get
            End Property

            Public Property ExportDatum As Date
                Get
                    Dim result As Date
                    ' The cell's text is parsed, so DBNull or unparsable content yields Nothing,
                    ' which is the default Date.
                    If Date.TryParse(Me._dataRow(ColExportDatum).ToString, result) Then
                        Return result
                    End If

                    Return Nothing
                End Get
                Set(ByVal value As Date)
                    _dataRow(ColExportDatum) = value
                End Set
            End Property

            Public Property ExportZeit As String
                Get
                    Return DataTools.GetTrimmedRecValueS(_dataRow, ColExportZeit)
                End Get
                Set(ByVal value As String)
                    DataTools.UpdateColumn(_dataRow, ColExportZeit, value)
                End Set
            End Property

            Public Property ExportVerzeichnis As String
                Get
                    Return DataTools.GetTrimmedRecValueS(_dataRow, ColVerzeichnis)
                End Get
                Set(ByVal value As String)
                    DataTools.UpdateColumn(_dataRow, ColVerzeichnis, value)
                End Set
            End Property

            Friend Property Beschreibung As String
                Get
                    Return DataTools.GetTrimmedRecValueS(_dataRow, ColBeschreibung)
                End Get
                Set(ByVal value As String)
                    DataTools.UpdateColumn(_dataRow, ColBeschreibung, value)
                End Set
            End Property

            Public Property Gruppe As String
                Get
                    Return DataTools.GetTrimmedRecValueS(_dataRow, ColGruppe)
                End Get
                Set(ByVal value As String)
                    DataTools.UpdateColumn(_dataRow, ColGruppe, value)
                End Set
            End Property

            Public Property Benutzer As String
                Get
                    Dim result As String = DataTools.GetTrimmedRecValueS(_dataRow, ColUsername)
                    If String.IsNullOrEmpty(result) Then
                        ' An empty or missing user name is returned as the fixed text Unbekannt.
                        result = "Unbekannt"
                    End If
                    Return result
                End Get
                Set(ByVal value As String)
                    DataTools.UpdateColumn(_dataRow, ColUsername, value)
                End Set
            End Property

            Friend Property ImportDate As Date
                Get
                    ' DBNull maps to the default Date, so callers cannot tell a missing import
                    ' date from that value.
                    If IsDBNull(_dataRow(ColImportDatum)) Then
                        Return Nothing
                    End If
                    Return _dataRow(ColImportDatum)
                End Get
                Set(ByVal value As Date)
                    _dataRow(ColImportDatum) = value
                End Set
            End Property

            Friend Function Row() As DataRow
                Return _dataRow
            End Function

            Public Sub Delete()
                ' Marks the row deleted in the cached table; it leaves the database only when
                ' SaveChanges runs.
                _dataRow.Delete()
            End Sub


        End Class

#End Region

    End Class
End Namespace
