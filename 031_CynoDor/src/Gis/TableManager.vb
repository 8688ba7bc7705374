' Registers base tables with their data sources and tracks temporary tables derived from them, so
' that a table name can be resolved to the data source object that holds it. Temp-to-base links
' are kept in two case-insensitive dictionaries, as in SelectionManager. Base tables are stored in
' _baseTables as TableInfo objects, each bound to an IGisData from _dataGisList. AddBaseTable must
' run for a name before GetBaseTable can find it. GetGis and AddGis create and deduplicate data
' sources, so tables that share settings also share one IGisData.
Imports CynoDor.Shared.Error

Namespace Gis
''' <summary>
''' Klasse zur Verwaltung von internen und registrierten Tabellen
''' </summary>
Public Class TableManager

    Private ReadOnly _tempTableNames As Dictionary(Of String, String)
    Private ReadOnly _baseTableNames As Dictionary(Of String, String)

    ''' <summary>
    ''' Holds the registered base tables by Name; AddBaseTable sets each entry's DataGis.
    ''' </summary>
    Private ReadOnly _baseTables As Dictionary(Of String, TableInfo)

    ''' <summary>
    ''' Holds the data sources by GisId; entries are added only through AddGis.
    ''' </summary>
    Private ReadOnly _dataGisList As Dictionary(Of Integer, Contracts.Gis.IGisData)
    ''' <summary>
    ''' Holds the connection settings by AutoId; entries are added by GetGis(dbSettings) through
    ''' AddDbSettings.
    ''' </summary>
    Private ReadOnly _dbSettingsList As Dictionary(Of Integer, Contracts.Data.IDbSettings)

    Public Sub New()

        _tempTableNames = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        _baseTableNames = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)

        _baseTables = New Dictionary(Of String, TableInfo)(StringComparer.CurrentCultureIgnoreCase)

        _dataGisList = New Dictionary(Of Integer, Contracts.Gis.IGisData)
        _dbSettingsList = New Dictionary(Of Integer, Contracts.Data.IDbSettings)

    End Sub

    ''' <summary>
    ''' Uses the same link rules as SelectionManager.Add, except that names differing only in case
    ''' count as equal. RemoveByValue drops a base entry whose reverse link points to this temp
    ''' table.
    ''' </summary>
    Protected Friend Sub Add(tempTableName As String, baseTableName As String)

        If tempTableName.IsEmpty OrElse tempTableName.IsEqual(baseTableName, True) Then Return

        If _tempTableNames.ContainsKey(tempTableName) Then
            If baseTableName.IsNotEmpty Then _baseTableNames.Remove(baseTableName)
            If tempTableName.IsNotEmpty Then _tempTableNames.Remove(tempTableName)
        End If

        If _baseTableNames.ContainsValue(tempTableName) Then _baseTableNames.RemoveByValue(tempTableName)

        If Not _tempTableNames.ContainsKey(tempTableName) Then _tempTableNames.Add(tempTableName, baseTableName)

        If baseTableName.IsNotEmpty AndAlso Not _baseTableNames.ContainsKey(baseTableName) Then _baseTableNames.Add(baseTableName, tempTableName)

    End Sub

    Protected Friend Sub Remove(tempTableName As String)

        If tempTableName.IsEmpty Then Return

        If _tempTableNames.ContainsKey(tempTableName) Then

            Dim baseTableName As String = Me.GetBaseTableName(tempTableName)

            If baseTableName.IsNotEmpty AndAlso String.Equals(_baseTableNames.GetValue(baseTableName), tempTableName, StringComparison.CurrentCultureIgnoreCase) Then _baseTableNames.Remove(baseTableName)
            If tempTableName.IsNotEmpty Then _tempTableNames.Remove(tempTableName)
        End If

        ' Also drops any base-table registration under this name, so calling Remove with a base
        ' table's own name unregisters it.
        _baseTables.Remove(tempTableName)

    End Sub

    ''' <summary>
    ''' With recursive set, follows chains of temp tables: if Sel2 maps to Sel1 and Sel1 maps to
    ''' Roads, the call returns Roads, and without it returns Sel1.
    ''' </summary>
    Protected Friend Function GetBaseTableName(tempTableName As String, Optional recursive As Boolean = False) As String

        Dim baseTableName As String = _tempTableNames.GetValue(tempTableName)

        If baseTableName.IsEmpty Then Return tempTableName
        If recursive Then Return Me.GetBaseTableName(baseTableName, recursive)

        Return baseTableName

    End Function

    Protected Friend Function IsBaseTable(tableName As String) As Boolean

        Return _baseTables.ContainsKey(tableName)

    End Function

    Public Function GetBaseTable(tableName As String, Optional recursive As Boolean = False) As Contracts.Gis.IGisData.ITable

        Dim baseTableName As String = Me.GetBaseTableName(tableName, recursive)

        Try
            ' The indexer throws KeyNotFoundException for an unregistered name, which is turned
            ' into a WarningException for the user below.
            Dim baseTableInfo As TableInfo = _baseTables(baseTableName)
            ' Gets the source through GetBaseTableGis and opens the table by BaseName and Schema,
            ' so a TableInfo whose BaseName differs from its Name is reached by BaseName.
            Return Me.GetBaseTableGis(baseTableName, recursive).Table(baseTableInfo.BaseName, baseTableInfo.Schema)

        Catch kex As KeyNotFoundException
            Throw New WarningException($"Die Tabelle [{baseTableName}] ist nicht registriert.{Environment.NewLine}Eventuell existiert diese nicht. (TableManager)")

        End Try

    End Function

    Protected Friend Function GetBaseTableInternal(tableName As String) As Contracts.Gis.IGisData.ITable

        Dim baseTableName As String = Me.GetBaseTableName(tableName, True)
        ' Always resolves the full chain, unlike GetBaseTable's default.
        Dim baseTableInfo As TableInfo = _baseTables.GetValue(baseTableName)
        ' Uses BaseName, which falls back to Name, as GetBaseTable does.
        Return baseTableInfo.DataGis.Table(baseTableInfo.BaseName, baseTableInfo.Schema)

    End Function

    Protected Friend Function GetTempTable(tempTableName As String) As Contracts.Gis.IGisData.ITable

        Return Me.GetTempTableGis(tempTableName).Table(tempTableName)

    End Function

    Protected Friend Function GetTempTableNames() As Dictionary(Of String, String)

        Return _tempTableNames

    End Function


    Protected Friend Function ContainsTempTable(tempTableName As String) As Boolean

        Return _tempTableNames.ContainsKey(tempTableName)

    End Function

    Public Sub AddBaseTable(baseTableInfo As TableInfo)

        If baseTableInfo?.Name.IsEmpty Then Return

        ' TableType is read while DataGis is still empty, so it returns the stored value. Type 0
        ' gets the source under id 1; other types get a source built or reused from DbSettings.
        If baseTableInfo.DataGis.IsNull Then
            If baseTableInfo.TableType = 0 Then
                baseTableInfo.DataGis = Me.GetMiGis

            Else
                baseTableInfo.DataGis = Me.GetGis(baseTableInfo.DbSettings)

            End If

        Else
            ' AddGis swaps in an already-registered source with the same GisId, so tables that
            ' share a source share one instance.
            baseTableInfo.DataGis = Me.AddGis(baseTableInfo.DataGis)

        End If

        _baseTables.SetValue(baseTableInfo.Name, baseTableInfo)

    End Sub

    Protected Friend Function GetTableSchema(basetableName As String) As String

        Dim baseTableInfo As TableInfo = _baseTables.GetValue(basetableName)

        Return If(baseTableInfo.IsNotNull, baseTableInfo.Schema, "")

    End Function

    Protected Friend Function GetBaseTableGis(tableName As String, Optional recursive As Boolean = False) As Contracts.Gis.IGisData

        Dim baseTableName As String = If(recursive, Me.GetBaseTableName(tableName, True), tableName)
        Dim baseTableInfo As TableInfo = _baseTables.GetValue(baseTableName)

        Return If(baseTableInfo.IsNotNull, baseTableInfo.DataGis, Me.GetMiGis)

    End Function

    Protected Friend Function GetTempTableGis(tempTableName As String) As Contracts.Gis.IGisData

        ' A registered base table is its own source; otherwise its mapped base is used.
        Dim baseTableName As String = If(Me.IsBaseTable(tempTableName), tempTableName, Me.GetBaseTableName(tempTableName))

        ' falls doppelte temp Tabelle: ermittle die synchrone original-Tabelle
        If Not _baseTables.ContainsKey(baseTableName) Then baseTableName = Me.GetBaseTableName(baseTableName)
        ' Example: with Sel2 -> Sel1 -> Roads, the first step gives Sel1, which is not registered,
        ' so the second step gives Roads; at most two steps are taken.
        Dim baseTableInfo As TableInfo = _baseTables.GetValue(baseTableName)

        ' If the result is unregistered, the source under id 1 is used instead.
        Return If(baseTableInfo.IsNotNull, baseTableInfo.DataGis, Me.GetMiGis)

    End Function

    Protected Friend Function AddGis(dataGis As Contracts.Gis.IGisData) As Contracts.Gis.IGisData

        ' Keyed by GisId: a second source with the same id is not stored, and the first one is
        ' returned.
        If _dataGisList.ContainsKey(dataGis.GisId) Then Return _dataGisList.Item(dataGis.GisId)

        _dataGisList.Add(dataGis.GisId, dataGis)
        Return dataGis

    End Function

    ''' <summary>
    ''' gibt ggf nach hinzufügen der Gis datengrundlage diese wieder zurück
    ''' </summary>
    ''' <param name="dbSettings">connection settings</param>
    ''' <returns>IGisData  gis data</returns>
    Private Function GetGis(dbSettings As Contracts.Data.IDbSettings) As Contracts.Gis.IGisData

        ' Looks up _dataGisList using the settings' AutoId as the key.
        Dim dataGis As Contracts.Gis.IGisData = Me.GetGis(dbSettings.AutoId)

        If dataGis.IsNotNull Then Return dataGis
        ' Rückgabewert über Strukturtypenabfrage ermitteln
        If TypeOf (dbSettings) Is Data.SqlServer.SqlSettings Then
            dataGis = Me.AddGis(New Gis.SQLServer.Data(DirectCast(dbSettings, Data.SqlServer.SqlSettings), Globals.SessionId))

        Else
            If TypeOf (dbSettings) Is Data.Oracle.OraSettings Then
                dataGis = Me.AddGis(New Gis.Oracle.Data(DirectCast(dbSettings, Data.Oracle.OraSettings), Globals.SessionId))
            Else
                ' Settings of any other type leave dataGis empty, yet the settings are still
                ' recorded below.
                If TypeOf (dbSettings) Is Data.PostgreSQL.PgSettings Then dataGis = Me.AddGis(New Gis.PostGis.Data(DirectCast(dbSettings, Data.PostgreSQL.PgSettings), Globals.SessionId))

            End If

        End If

        ' Records the settings by AutoId; an existing entry for that id is kept.
        Me.AddDbSettings(dbSettings)

        Return dataGis

    End Function

    Protected Friend Function GetGis(gisId As Integer) As Contracts.Gis.IGisData

        Return _dataGisList.GetValue(gisId)

    End Function

    Protected Friend Function GetMiGis() As Contracts.Gis.IGisData

        Return Me.GetGis(1)

    End Function

    Protected Friend Function GetGis(params As Contracts.Gis.IGisData.ITable.TableParams) As Contracts.Gis.IGisData

        Dim dataGis As Contracts.Gis.IGisData = Nothing

        ' A positive DbmsId is tried first. The connection settings are used only if that finds no
        ' source, and they may create one.
        If params.DbmsId > 0 Then dataGis = Me.GetGis(params.DbmsId)
        If dataGis.IsNull AndAlso params.DbmsConnSettings.IsNotNull Then dataGis = Me.GetGis(params.DbmsConnSettings)

        Return dataGis

    End Function

    Protected Friend Function GetGisList() As IEnumerable(Of Contracts.Gis.IGisData)

        Return _dataGisList.Select(Function(dgl) dgl.Value)

    End Function

    ''' <summary>
    ''' fügt die connection settings zur TablemanagerList hinzu
    ''' anschließend werden die connection settings zurückgegeben
    ''' </summary>
    ''' <param name="dbSettings">connection settings</param>
    ''' <returns>IDbSettings settings</returns>
    Private Function AddDbSettings(dbSettings As Contracts.Data.IDbSettings) As Contracts.Data.IDbSettings

        If Not _dbSettingsList.ContainsKey(dbSettings.AutoId) Then
            _dbSettingsList.Add(dbSettings.AutoId, dbSettings)
        End If

        Return dbSettings

    End Function

    Protected Friend Function GetDbSettings(dbSettingsId As Integer) As Contracts.Data.IDbSettings

        Return _dbSettingsList.GetValue(dbSettingsId)

    End Function


    Public Class TableInfo

        Public Property Name As String
        Private _baseName As String
        Public Property BaseName As String
            Get
                ' Falls back to Name when no separate BaseName was set.
                Return If(_baseName.IsNotEmpty, _baseName, Name)
            End Get
            Set(value As String)
                _baseName = value
            End Set
        End Property
        Public Property Schema As String
        Public Property DbSettings As Contracts.Data.IDbSettings

        Private _tableType As Contracts.Gis.IGis.TableType
        Public Property TableType As Contracts.Gis.IGis.TableType
            Get
                ' Once DataGis is set, the type comes from the source and the stored value is
                ' ignored.
                Return If(DataGis.IsNotNull, Extensions.GisExtensions.GetTableType(DataGis), _tableType)
            End Get
            Set(value As Contracts.Gis.IGis.TableType)
                _tableType = value
            End Set
        End Property

        Public Property DataGis As Contracts.Gis.IGisData

        Public Overrides Function ToString() As String

            Return $"{TableType.ToString} {Schema}"

        End Function

    End Class

End Class
End Namespace
