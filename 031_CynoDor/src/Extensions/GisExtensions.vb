' Extension methods that turn the general GIS data, table and application interfaces into concrete
' provider types, and map between provider kinds. MapInfo data is reached either directly or
' through the MapInfo part of a mixed data object. Database handles are chosen by GisType or
' TableType, and only SQL Server, PostGIS and Oracle yield one. Other helpers enforce a single
' primary key column and close the multi-join temp tables held by mixed data.
Imports System.Runtime.CompilerServices
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Data
Imports MiGis = CynoDor.Gis.MapInfo
Imports MixGis = CynoDor.Gis.Mix
Imports SqlServerGis = CynoDor.Gis.SQLServer
Imports PostGisGis = CynoDor.Gis.PostGis
Imports OracleGis = CynoDor.Gis.Oracle

Namespace Extensions
Public Module GisExtensions

    ''' <summary>
    ''' A direct MapInfo cast is tried first, then the MiDataGis of mixed data. Any other
    ''' implementation, or a null argument, gives Nothing, so callers must check the result.
    ''' </summary>
    <Extension>
    Public Function ToMiDataGis(dataGis As IGisData) As MiGis.Data
        Dim miDataGis = TryCast(dataGis, MiGis.Data)

        If miDataGis.IsNotNull() Then
            Return miDataGis
        End If

        Dim mixDataGis = TryCast(dataGis, MixGis.Data)

        If mixDataGis.IsNotNull() Then
            Return mixDataGis.MiDataGis
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for anything that is not mixed data.
    ''' </summary>
    <Extension>
    Public Function ToMixDataGis(dataGis As IGisData) As MixGis.Data
        Return TryCast(dataGis, MixGis.Data)
    End Function

    <Extension>
    Public Function ToMiTable(tableInfo As IGisData.ITable) As MiGis.Data.TableInfo
        Return TryCast(tableInfo, MiGis.Data.TableInfo)
    End Function

    <Extension>
    Public Function ToMiAppGis(dataGis As IGisApplication) As MiGis.Application
        Return TryCast(dataGis, MiGis.Application)
    End Function

    ''' <summary>
    ''' The table manager resolves the base table's own GIS data, with False as its second argument.
    ''' That object's GisType then picks the concrete provider whose DbObject is returned. MapInfo
    ''' and any other type give Nothing.
    ''' </summary>
    <Extension>
    Public Function GetIDatabase(mixDataGis As MixGis.Data, tableName As String) As IDatabase
        Dim m As IGisData = mixDataGis.TableManager.GetBaseTableGis(tableName, False)

        Select Case m.GisType
            Case IGis.GisType.SQLServer
                Return TryCast(m, SqlServerGis.Data).DbObject
            Case IGis.GisType.PostGis
                Return TryCast(m, PostGisGis.Data).DbObject
            Case IGis.GisType.Oracle
                Return TryCast(m, OracleGis.Data).DbObject
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' This works like the mixed-data overload, but it branches on the table's TableType and casts
    ''' the table's DataGis.
    ''' </summary>
    <Extension>
    Public Function GetIDatabase(tableInfo As IGisData.ITable) As IDatabase
        Select Case tableInfo.TableType
            Case IGis.TableType.SQLServer
                Return TryCast(tableInfo.DataGis, SqlServerGis.Data).DbObject
            Case IGis.TableType.PostGis
                Return TryCast(tableInfo.DataGis, PostGisGis.Data).DbObject
            Case IGis.TableType.Oracle
                Return TryCast(tableInfo.DataGis, OracleGis.Data).DbObject
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Any GisType other than the three database kinds falls back to MapInfo, so there is no
    ''' "unknown" result.
    ''' </summary>
    <Extension>
    Public Function GetTableType(dataGis As IGisData) As IGis.TableType
        Select Case dataGis.GisType
            Case IGis.GisType.SQLServer
                Return IGis.TableType.SQLServer
            Case IGis.GisType.PostGis
                Return IGis.TableType.PostGis
            Case IGis.GisType.Oracle
                Return IGis.TableType.Oracle
            Case Else
                Return IGis.TableType.MapInfo
        End Select
    End Function

    ''' <summary>
    ''' A null table gives Nothing. With showError True, the default, any count other than exactly
    ''' one primary key column throws ArgumentOutOfRangeException, and its message names the table.
    ''' With False, zero columns give Nothing and two or more give the first.
    ''' </summary>
    <Extension>
    Public Function GetPrimaryKey(tableInfo As IGisData.ITable, Optional showError As Boolean = True) As IGisData.ITable.IColumn
        If tableInfo.IsNull() Then Return Nothing

        Dim wertPrimaryKeys = tableInfo.PrimaryKeyColumns

        If wertPrimaryKeys.Count <> 1 AndAlso showError Then
            Throw New ArgumentOutOfRangeException($"Für die Tabelle {tableInfo.Name.Highlight()} muss in der Datenbank genau eine Spalte als Primärschlüssel gesetzt sein.")
        End If

        Return wertPrimaryKeys.FirstOrDefault
    End Function

    ''' <summary>
    ''' Only mixed data is handled, and other data is silently ignored. Temp tables whose key starts
    ''' with "tmpMultiJoin", as checked by StartsWithIC, are closed.
    ''' </summary>
    <Extension>
    Public Sub CloseMultiJoinTables(dataGis As IGisData)
        Dim mixDataGis = TryCast(dataGis, MixGis.Data)

        If mixDataGis.IsNotNull() Then
            For Each tmpTable In mixDataGis.TableManager.GetTempTableNames()
                If tmpTable.Key.StartsWithIC("tmpMultiJoin") Then
                    mixDataGis.TableManager.GetTempTable(tmpTable.Key).Close()
                End If
            Next
        End If
    End Sub

End Module

End Namespace
