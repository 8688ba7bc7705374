' Central registry that links table names to the GIS sources holding them. Temp-to-base name
' mappings are kept as a pair of dictionaries, base tables as TableInfo records keyed by name, and
' GIS sources and database settings are cached by id, so one instance is reused by every table
' with the same id. AddBaseTable fills in or deduplicates a record's DataGis before storing it.
' The Get methods later resolve a temp name, optionally through several levels, to its base record
' and ask that record's DataGis for the table. Names without a record fall back to the GIS
' registered under id 1.
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Extensions
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Shared.Error

Public Class TableManager
    ''' <summary>
    ''' Registration record for a base table: Name is the registry key, while BaseName (falling back
    ''' to Name) and Schema are what is passed to DataGis.Table when the table is opened.
    ''' </summary>
    Public Class TableInfo
        Public Property Name As String
        Public Property BaseName As String
            Get
                Return If(_baseName.IsNotEmpty, _baseName, Name)
            End Get
            Set(value As String)
                _baseName = value
            End Set
        End Property
        Private _baseName As String
        Public Property Schema As String
        Public Property DbSettings As IDbSettings
        Private _tableType As IGis.TableType
        Public Property TableType As IGis.TableType
            Get
                ' Once DataGis is set, the type is derived from it and the stored value is
                ' ignored; the stored value matters only before that, when AddBaseTable reads it
                ' to choose between the id-1 GIS and a settings-based one.
                Return If(DataGis.IsNotNull,
                          DataGis.GetTableType(),
                          _tableType)
            End Get
            Set(value As IGis.TableType)
                _tableType = value
            End Set
        End Property
        Public Property DataGis As IGisData

        Public Overrides Function ToString() As String
            Return $"{TableType} {Schema}"
        End Function
    End Class

    Private ReadOnly _tempTableNames As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
    Private ReadOnly _baseTableNames As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' Base table records keyed by TableInfo.Name, ignoring case like the name maps.
    ''' </summary>
    Private ReadOnly _baseTables As Dictionary(Of String, TableInfo) = New Dictionary(Of String, TableInfo)(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' GIS sources keyed by GisId; the first instance registered for an id is the one every later
    ''' lookup returns.
    ''' </summary>
    Private ReadOnly _dataGisList As Dictionary(Of Integer, IGisData) = New Dictionary(Of Integer, IGisData)

    ''' <summary>
    ''' Database settings keyed by AutoId, filled when a GIS is obtained from settings.
    ''' </summary>
    Private ReadOnly _dbSettingsList As Dictionary(Of Integer, IDbSettings) = New Dictionary(Of Integer, IDbSettings)

    Protected Friend Sub Add(tempTableName As String, baseTableName As String)
        If tempTableName.IsEmpty OrElse tempTableName.IsEqual(baseTableName, True) Then Exit Sub

        ' Follows the same replacement rules as SelectionManager.Add: a re-added temp loses stale
        ' reverse entries, and a base already claimed by another temp keeps its first mapping.
        If _tempTableNames.ContainsKey(tempTableName) Then
            If baseTableName.IsNotEmpty Then _baseTableNames.Remove(baseTableName)
            If tempTableName.IsNotEmpty Then _tempTableNames.Remove(tempTableName)
        End If
        If _baseTableNames.ContainsValue(tempTableName) Then  ''Eigentlich nie 
            _baseTableNames.RemoveByValue(tempTableName)
        End If

        If Not _tempTableNames.ContainsKey(tempTableName) Then
            _tempTableNames.Add(tempTableName, baseTableName)
        End If
        If baseTableName.IsNotEmpty AndAlso Not _baseTableNames.ContainsKey(baseTableName) Then
            _baseTableNames.Add(baseTableName, tempTableName)
        End If

    End Sub

    Protected Friend Sub Remove(tempTableName As String)
        If tempTableName.IsEmpty Then Exit Sub

        If _tempTableNames.ContainsKey(tempTableName) Then
            Dim baseTableName = GetBaseTableName(tempTableName)
            If baseTableName.IsNotEmpty AndAlso String.Equals(_baseTableNames.GetValue(baseTableName), tempTableName, StringComparison.CurrentCultureIgnoreCase) Then _baseTableNames.Remove(baseTableName)
            If tempTableName.IsNotEmpty Then _tempTableNames.Remove(tempTableName)
        End If
        ' The name is also dropped from the base table records, so a name registered as both temp
        ' and base loses both; for a name without a record this does nothing.
        _baseTables.Remove(tempTableName)

    End Sub

    Protected Friend Function GetBaseTableName(tempTableName As String, Optional recursive As Boolean = False) As String
        Dim baseName = _tempTableNames.GetValue(tempTableName)
        ' With recursive True the chain is followed to its end: for T2 mapped to T1 and T1 mapped
        ' to B, the result is B, while the plain call returns T1. A name with no entry ends the
        ' walk and is returned unchanged.
        Return If(
            baseName.IsEmpty(),
            tempTableName,
            If(recursive, GetBaseTableName(baseName, recursive), baseName)
        )
    End Function

    Protected Friend Function IsBaseTable(tableName As String) As Boolean
        Return _baseTables.ContainsKey(tableName)
    End Function

    Protected Friend Function IsTempTable(tableName As String) As Boolean
        Return _tempTableNames.ContainsKey(tableName)
    End Function

    Public Function GetBaseTable(tableName As String, Optional recursive As Boolean = False) As IGisData.ITable ' Return als IGisData.Table
        ' The record is looked up under the resolved name, so only with recursive True can a temp
        ' of a temp reach its base record.
        Dim baseTableName = GetBaseTableName(tableName, recursive)

        Try
            ' A missing registration surfaces as a WarningException rather than
            ' KeyNotFoundException. As GetBaseTableInternal, this uses BaseName, which is Name
            ' when no separate base name was set.
            With _baseTables(baseTableName)
                Return GetBaseTableGis(baseTableName, recursive).Table(.BaseName, .Schema)
            End With
        Catch ex As KeyNotFoundException
            Throw New WarningException($"Die Tabelle [{baseTableName}] ist nicht registriert.{Environment.NewLine}Eventuell existiert diese nicht. (TableManager)", 0)
        End Try

    End Function
    Protected Friend Function GetBaseTableInternal(tableName As String) As IGisData.ITable
        ' Always follows the whole chain and takes the GIS straight from the record, without
        ' GetBaseTable's conversion of a missing registration into a WarningException.
        Dim bTableName = GetBaseTableName(tableName, True)

        With _baseTables.GetValue(bTableName)
            Return .DataGis.Table(.BaseName, .Schema)
        End With
    End Function

    Protected Friend Function GetTempTable(tempTableName As String) As IGisData.ITable ' Return als IGisData.Table
        ' The GIS comes from the underlying base table, but the table is opened under the temp
        ' name itself, with no schema.
        Return GetTempTableGis(tempTableName).Table(tempTableName)
    End Function

    Protected Friend Function GetTempTableNames() As Dictionary(Of String, String)
        ' Hands out the live dictionary rather than a copy, so later Add and Remove calls are
        ' visible to whoever holds it.
        Return _tempTableNames
    End Function

    Protected Friend Function ContainsTempTable(tempTableName As String) As Boolean
        Return _tempTableNames.ContainsKey(tempTableName)
    End Function

    Public Sub AddBaseTable(baseTableInfo As TableInfo)
        ' A record with an empty name is not registered.
        If baseTableInfo?.Name.IsEmpty() = True Then Return

        If baseTableInfo.DataGis.IsNull Then
            ' Without a DataGis, MapInfo records get the GIS under id 1 and all others one reused
            ' or created from their DbSettings; a supplied DataGis is swapped for any instance
            ' already registered with the same GisId.
            baseTableInfo.DataGis = If(baseTableInfo.TableType = IGis.TableType.MapInfo, GetMiGis(), GetGis(baseTableInfo.DbSettings))
        Else
            baseTableInfo.DataGis = AddGis(baseTableInfo.DataGis)
        End If

        ' Stored under Name, which is the key that resolved base names are looked up by.
        _baseTables.SetValue(baseTableInfo.Name, baseTableInfo)
    End Sub

    Protected Friend Function GetTableSchema(basetableName As String) As String
        Dim tableInfo = _baseTables.GetValue(basetableName)
        ' An unregistered name gives an empty schema rather than Nothing.
        Return If(tableInfo.IsNotNull, tableInfo.Schema, "")
    End Function

    Public Function GetBaseTableGis(tableName As String, Optional recursive As Boolean = False) As IGisData
        ' Without recursive the name is used as is, so a temp name finds no record and falls back
        ' to the GIS under id 1.
        Dim bTableName = If(recursive, GetBaseTableName(tableName, True), tableName)
        With _baseTables.GetValue(bTableName)
            Return If(.IsNotNull, .DataGis, GetMiGis)
        End With
    End Function

    ''' <summary>
    ''' Es wird die IDataGis zurückgegeben egal ob Table oder Temptable
    ''' Schaut erst ob es Temptable ist und leitet die Gis aus dem ermittelten BaseTable ab
    ''' </summary>
    Protected Friend Function GetTempTableGis(tempTableName As String) As IGisData
        ' Covers up to two mapping levels: for T2 mapped to T1 and T1 mapped to B, the first step
        ' gives T1, which has no record, so the second step gives B. Deeper chains, or a final
        ' name without a record, fall back to the GIS under id 1.
        Dim baseTableName As String = If(IsBaseTable(tempTableName), tempTableName, GetBaseTableName(tempTableName))
        If Not _baseTables.ContainsKey(baseTableName) Then baseTableName = GetBaseTableName(baseTableName)

        With _baseTables.GetValue(baseTableName)
            Return If(.IsNotNull, .DataGis, GetMiGis)
        End With
    End Function

    ''' <summary>
    ''' Diese Methode muss immer aufgerufen werden.
    ''' Es wird geprüft ob die DataGis schon bekannt ist.
    ''' Gibt immer die vorhander DataGis zurück.
    ''' </summary>
    Protected Friend Function AddGis(dataGis As IGisData) As IGisData
        ' The first instance registered for a GisId wins; a later instance with the same id is not
        ' stored and the registered one is returned, so callers must use the return value.
        If _dataGisList.ContainsKey(dataGis.GisId) Then
            Return _dataGisList(dataGis.GisId)
        Else
            _dataGisList.Add(dataGis.GisId, dataGis)
            Return dataGis
        End If
    End Function

    Private Function GetGis(dbSettings As IDbSettings) As IGisData
        ' The GIS list is searched under the settings' AutoId first; on a hit that GIS is returned
        ' at once and the settings are not registered.
        Dim gis = GetGis(dbSettings.AutoId)
        If gis.IsNotNull Then Return gis

        ' The concrete settings type picks the GIS class, tested in the order SQL Server, Oracle,
        ' PostgreSQL; any other settings type leaves gis as Nothing, yet the settings are still
        ' registered below.
        If TryCast(dbSettings, CynoDor.Data.SqlServer.SqlSettings).IsNotNull Then
            gis = AddGis(New SQLServer.Data(DirectCast(dbSettings, CynoDor.Data.SqlServer.SqlSettings), Project.Contracts.Globals.Info.SessionId))
        ElseIf TryCast(dbSettings, CynoDor.Data.Oracle.OraSettings).IsNotNull Then
            gis = AddGis(New Oracle.Data(DirectCast(dbSettings, CynoDor.Data.Oracle.OraSettings), Project.Contracts.Globals.Info.SessionId))
        ElseIf TryCast(dbSettings, CynoDor.Data.PostgreSQL.PgSettings).IsNotNull Then
            gis = AddGis(New PostGis.Data(DirectCast(dbSettings, CynoDor.Data.PostgreSQL.PgSettings), Project.Contracts.Globals.Info.SessionId))
        End If

        AddDbSettings(dbSettings)
        Return gis

    End Function

    Protected Friend Function GetGis(gisId As Integer) As IGisData
        Return _dataGisList.GetValue(gisId)
    End Function

    Protected Friend Function GetMiGis() As IGisData
        Return GetGis(1)
    End Function

    Protected Friend Function GetGis(params As IGisData.ITable.TableParams) As IGisData

        Dim gis As IGisData = Nothing
        ' A DbmsId of zero or less skips the id lookup; connection settings are tried only when
        ' the id finds nothing, and Nothing is returned when neither yields a GIS.
        If params.DbmsId > 0 Then
            gis = GetGis(params.DbmsId)
        End If
        If gis.IsNull AndAlso params.DbmsConnSettings.IsNotNull Then
            gis = GetGis(params.DbmsConnSettings)
        End If

        Return gis
    End Function

    Protected Friend Function GetGisList() As IEnumerable(Of IGisData)
        ' The Select is deferred, so the sequence reads the dictionary at enumeration time and
        ' includes sources added after this call.
        Return _dataGisList.Select(Function(dgl) dgl.Value)
    End Function


    ''' <summary>
    ''' Diese Methode muss immer aufgerufen werden.
    ''' Wird im Session-Manager immer aufgerufen und prüft ob die Verbindungs-Settings schon verwendet werde.
    ''' Gibt immer die vorhander Settings zurück
    ''' </summary>
    Private Function AddDbSettings(dbSettings As IDbSettings) As IDbSettings
        ' Keeps the first settings registered per AutoId; the argument itself is returned, not the
        ' stored entry.
        If Not _dbSettingsList.ContainsKey(dbSettings.AutoId) Then _dbSettingsList.Add(dbSettings.AutoId, dbSettings)
        Return dbSettings
    End Function

    Protected Friend Function GetDbSettings(dbSettingsId As Integer) As IDbSettings
        Return _dbSettingsList.GetValue(dbSettingsId)
    End Function

End Class
