' Runs a stored procedure that traces the edges between a start node and an end node. If nothing
' comes back, it swaps the two nodes and traces again. The procedure returns table names, which
' are sorted by prefix. Four of those tables are copied into local temp tables through the
' inherited PrepareTempTable, and the edge-ID table is then dropped.
Imports CynoDor.Developer.Kanal.Dialogs
Imports Res = CynoDor.Resources.Resources
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Map
Imports CynoDor.Gis
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Win.Dialogs
Imports Infragistics.Win.UltraWinGrid
Imports CynoDor.Gis.SqlServer
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.[Shared]

Public Class Laengsschnitt
    Inherits KanalBase

    Public Sub New(dataGis As IGisData)
        MyBase.New(dataGis)
    End Sub

#Region "Überweisung ohne Features"

    ''' <summary>
    ''' Because both arguments are ByRef, after a retry the caller's variables hold the swapped
    ''' nodes. For example, start "A" and end "B" come back as "B" and "A".
    ''' </summary>
    Public Sub Verfolgung(ByRef startknoten As String, ByRef endknoten As String)

        ' The shaft table decides both the database the procedure runs on and, through its table
        ' type, which procedure and parameter names are used.
        Dim _shafttable As IGisData.ITable = CType(MixDataGis, BaseDataGis).TableManager.GetBaseTable("Schacht", True)
        Dim _shaftdatabase As IDatabase = _shafttable.GetIDatabase
        Dim params As New List(Of IDatabase.DataParameter)
        ' The database's default schema is passed as the temp prefix for the tables the procedure
        ' creates.
        Dim Praefix As String = _shaftdatabase.DefaultSchema
        Dim session As String = MixDataGis.SessionId
        ' The SQL Server names are the defaults. Only PostGis overrides the parameter and
        ' function names, so every other table type calls the SQL Server procedure.
        Dim paramstartkante As String = "@StartKante"
        Dim paramendkante As String = "@EndKante"
        Dim paramtmppraefix As String = "@tmpPraefix"
        Dim paramsessionID As String = "@SessionID"
        Dim commandname As String = "dbo.KantenStrangverfolgung"

        ' Only PostGis has a branch; every other table type keeps the SQL Server names set above.
        Select Case _shafttable.TableType
            Case IGis.TableType.PostGis
                paramstartkante = "p_startkante"
                paramendkante = "p_endkante"
                paramtmppraefix = "p_tmppraefix"
                paramsessionID = "p_sessionid"
                commandname = "cynodor_kanten_strangverfolgung"
                session = session

        End Select

        params.Add(New IDatabase.DataParameter() With {.Name = paramstartkante, .Value = startknoten})
        params.Add(New IDatabase.DataParameter() With {.Name = paramendkante, .Value = endknoten})
        params.Add(New IDatabase.DataParameter() With {.Name = paramtmppraefix, .Value = Praefix})
        params.Add(New IDatabase.DataParameter() With {.Name = paramsessionID, .Value = session})

        ' Each string in the result is taken as the name of a table the procedure created.
        Dim result As List(Of String) = _shaftdatabase.GetList(commandname, CommandType.StoredProcedure, params)

        ' An empty result triggers one retry in the reverse direction. The parameter list is
        ' rebuilt because the node values have swapped.
        If result.Count = 0 Then
            Dim tmpknoten As String = startknoten
            startknoten = endknoten
            endknoten = tmpknoten
            params.Clear()
            params.Add(New IDatabase.DataParameter() With {.Name = paramstartkante, .Value = startknoten})
            params.Add(New IDatabase.DataParameter() With {.Name = paramendkante, .Value = endknoten})
            params.Add(New IDatabase.DataParameter() With {.Name = paramtmppraefix, .Value = Praefix})
            params.Add(New IDatabase.DataParameter() With {.Name = paramsessionID, .Value = session})

            result = _shaftdatabase.GetList(commandname, CommandType.StoredProcedure, params)
        End If


        ' If the reversed call is also empty, nothing is copied or dropped.
        If result.Count > 0 Then

            Dim kantenIds As String = ""
            Dim KnotenIds As String = ""
            Dim KantenName As String = ""
            Dim Befahrung As String = ""
            Dim ZuAblauf As String = ""

            ' A name matching none of the prefixes is ignored. If two names share a prefix, the
            ' later one wins. A prefix with no match leaves its variable as "".
            For Each tableName As String In result
                ' "VerfolgungKantenIDs" cannot start with "VerfolgungKanten_", so the edge-ID
                ' table and the edge table land in separate variables.
                If tableName.StartsWithIC("VerfolgungKantenIDs") Then
                    kantenIds = tableName
                ElseIf tableName.StartsWithIC("VerfolgungKanten_") Then
                    KantenName = tableName
                ElseIf tableName.StartsWithIC("VerfolgungKnoten") Then
                    KnotenIds = tableName
                ElseIf tableName.StartsWithIC("VerfolgungBefahrung") Then
                    Befahrung = tableName
                ElseIf tableName.StartsWithIC("VerfolgungZuAblauf") Then
                    ZuAblauf = tableName
                End If
            Next

            ' read "ZuAblauf" To geo file
            PrepareTempTable(ZuAblauf, "Haltung", "VerfolgungZuAblauf")

            ' read "Befahrung" To geo file
            PrepareTempTable(Befahrung, "KantenBefahrungZustand", "VerfolgungBefahrung")

            ' read "KnotenIds" To geo file
            PrepareTempTable(KnotenIds, "Schacht", "VerfolgungKnoten")

            ' read "KantenName" To geo file
            PrepareTempTable(KantenName, "Schacht", "VerfolgungKanten")

            ' The edge-ID table is not copied locally. It is dropped only after the four copies
            ' above have finished.
            _shaftdatabase.DropTable(kantenIds, "")
        End If
    End Sub
#End Region

End Class
