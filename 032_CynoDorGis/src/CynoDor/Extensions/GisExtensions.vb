' Extension helpers that narrow the GIS contract interfaces to their concrete MapInfo and Mix
' classes, fetch the database object behind SQL Server, PostGIS and Oracle sources, and format
' Boolean flags as fixed words. The plain casting helpers use TryCast, so a value of the wrong
' type gives Nothing rather than an exception. The GetIDatabase overloads instead match a GIS or
' table type first and then use DirectCast. GetPrimaryKey checks table key metadata,
' RemoveHiddenColumnsFromDataTable trims a DataTable, and CloseMultiJoinTables acts only on Mix
' sources.
Imports CynoDor.Gis
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Gis
Imports CynoDor.Gis.BaseDataGis
Imports CynoDor.Gis.MapInfo

Namespace Global.CynoDor.Extensions
Public Module GisExtensions

    <System.Runtime.CompilerServices.Extension>
    Public Function ToMiDataGis(dataGis As IGisData) As Gis.MapInfo.Data
        Dim miDataGis As Gis.MapInfo.Data = TryCast(dataGis, Gis.MapInfo.Data)

        ' A Mix source is not a Gis.MapInfo.Data itself, so its inner MiDataGis is returned instead.
        ' Any other source gives Nothing.
        Return If(miDataGis.IsNotNull(), miDataGis, If(TryCast(dataGis, Mix.Data)?.MiDataGis, Nothing))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToMixDataGis(dataGis As IGisData) As Mix.Data
        Return TryCast(dataGis, Mix.Data)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToMiTable(tableInfo As IGisData.ITable) As Gis.MapInfo.Data.TableInfo
        Return TryCast(tableInfo, Gis.MapInfo.Data.TableInfo)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToMixTable(tableInfo As IGisData.ITable) As Mix.Data.TableInfo
        Return TryCast(tableInfo, Mix.Data.TableInfo)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToMiAppGis(dataGis As IGisApplication) As Application
        Return TryCast(dataGis, Application)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GetIDatabase(mixDataGis As Mix.Data, tableName As String) As IDatabase
        Dim dataGis = mixDataGis.TableManager.GetBaseTableGis(tableName, False)
        ' Only the three database GIS types carry a DbObject here; any other GisType yields
        ' Nothing, so callers must handle a Nothing result.
        Select Case dataGis.GisType
            Case IGis.GisType.SQLServer : Return DirectCast(dataGis, SQLServer.Data).DbObject
            Case IGis.GisType.PostGIS : Return DirectCast(dataGis, PostGis.Data).DbObject
            Case IGis.GisType.Oracle : Return DirectCast(dataGis, Oracle.Data).DbObject
            Case Else : Return Nothing
        End Select
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function GetIDatabase(tableInfo As IGisData.ITable) As IDatabase
        ' Dispatches on the table's own TableType rather than on its GIS type, then casts the
        ' table's DataGis; this relies on TableType and DataGis agreeing, since DirectCast throws
        ' InvalidCastException otherwise.
        Select Case tableInfo.TableType
            Case IGis.TableType.SqlServer : Return DirectCast(tableInfo.DataGis, SQLServer.Data).DbObject
            Case IGis.TableType.PostGIS : Return DirectCast(tableInfo.DataGis, PostGis.Data).DbObject
            Case IGis.TableType.Oracle : Return DirectCast(tableInfo.DataGis, Oracle.Data).DbObject
            Case Else : Return Nothing
        End Select
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function IsMapInfo(tableInfo As IGisData.ITable) As Boolean
        Return tableInfo.TableType = IGis.TableType.MapInfo
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function GetTableType(dataGis As IGisData) As IGis.TableType
        ' Maps the three database GIS types to the matching table types and reports every other
        ' GIS type as MapInfo, so only these four values can come back.
        Select Case dataGis.GisType
            Case IGis.GisType.SQLServer : Return IGis.TableType.SqlServer
            Case IGis.GisType.PostGIS : Return IGis.TableType.PostGIS
            Case IGis.GisType.Oracle : Return IGis.TableType.Oracle
            Case Else : Return IGis.TableType.MapInfo
        End Select
    End Function

    ''' <summary>
    ''' Diese Routine ermittelt dur Name der Spalte mit Primärschlüssel.
    ''' </summary>
    ''' <returns>Es wird ein Table.ColumnInfo zurückgegeben. Kann auch Nothing sein.</returns>
    <System.Runtime.CompilerServices.Extension>
    Public Function GetPrimaryKey(tableInfo As IGisData.ITable, Optional showError As Boolean = True) As IGisData.ITable.IColumn
        ' A Nothing table returns Nothing before the key count is checked, so even showError True
        ' does not throw in that case.
        If tableInfo.IsNull() Then Return Nothing

        Dim primaryKeyColumns = tableInfo.PrimaryKeyColumns
        ' With showError True, zero or several key columns throw ArgumentOutOfRangeException; with
        ' False, a composite key (A, B) yields its first column A and a table without a key yields
        ' Nothing.
        If primaryKeyColumns.Count <> 1 AndAlso showError Then Throw New ArgumentOutOfRangeException($"Für die Tabelle {tableInfo.Name.Highlight} muss in der Datenbank genau eine Spalte als Primärschlüssel gesetzt sein.")
        Return primaryKeyColumns.FirstOrDefault()
    End Function


    <System.Runtime.CompilerServices.Extension>
    Public Sub CloseMultiJoinTables(dataGis As IGisData)
        'Tabellen schließen
        Dim mixDataGis = TryCast(dataGis, Mix.Data)
        ' Sources that are not Mix.Data, and Nothing, are skipped without any action.
        If mixDataGis.IsNotNull Then
            For Each kvp In mixDataGis.TableManager.GetTempTableNames
                ' Only temp tables whose names begin with tmpMultiJoin are closed; all other temp
                ' tables of the source stay open.
                If kvp.Key.StartsWithIC("tmpMultiJoin") Then
                    mixDataGis.TableManager.GetTempTable(kvp.Key).Close()
                End If
            Next
        End If
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function ToOnOff(state As Boolean) As String
        Return If(state = False, "Off", "On")
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToJaNein(state As Boolean) As String
        Return If(state = False, "Nein", "Ja")
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToOnSuspended(state As Boolean) As String
        Return If(state = False, "Suspended", "On")
    End Function

    ''' <summary>
    ''' Nothing counts as False here, so both Nothing and False print Off and only True prints On.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ToOnOff(state As Boolean?) As String
        Return If(state.GetValueOrDefault() = False, "Off", "On")
    End Function

    ''' <summary>
    ''' The matching columns are gathered into a list first because removing columns from
    ''' mainDt.Columns while enumerating it would invalidate the enumeration; the table passed in is
    ''' changed in place and that same instance is returned.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function RemoveHiddenColumnsFromDataTable(mainDt As DataTable) As DataTable
        'Versteckte Columns liste ermitteln
        Dim lColsToRemove = (From col In mainDt.Columns
            Where HiddenColumns.ContainsIC(DirectCast(col, DataColumn).ColumnName)).ToList()

        'versteckte Columns entfernen
        For Each col As DataColumn In lColsToRemove
            mainDt.Columns.Remove(col)
        Next

        Return mainDt
    End Function

End Module
End Namespace
