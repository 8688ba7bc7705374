' Runs a database trace along the edge network from one node, either with or against the flow
' direction. The stored procedure name and parameter names depend on whether the Schacht table
' lives in PostGIS or in the default database. The procedure returns the names of the temporary
' tables it created. The result table is prepared for display with the Schacht and Profil_K
' tables, and the ID table is then dropped.
Imports DataParameter = CynoDor.Contracts.Data.IDatabase.DataParameter
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Gis.IGis
Imports CynoDor.Extensions
Imports CynoDor.Gis

Public Class Strangverfolgung
  Inherits KanalBase

  Public Sub New(dataGis As IGisData)
    MyBase.New(dataGis)
  End Sub

  Public Sub Verfolgung(knoten As Long, inFliessrichtung As Boolean)
    Dim table = CType(MixDataGis, BaseDataGis).TableManager.GetBaseTable(PlugIn.KanalXPlugin.Tables.Schacht.Name, True)
    Dim db = table.GetIDatabase
    Dim parameters As List(Of DataParameter) = New List(Of DataParameter)
    ' The database's default schema is the prefix under which the procedure creates its temporary
    ' tables.
    Dim tmpPraefix As String = db.DefaultSchema
    Dim sessionId As String = MixDataGis.SessionId
    Dim pKnoten As String = "@Knoten"
    Dim pInFliess As String = "@infliessrichtung"
    Dim pTmpPraefix As String = "@tmpPraefix"
    Dim pSessionId As String = "@SessionID"
    Dim storedProc As String = "dbo.KantenStrangverfolgungGesamt"

    ' PostGIS uses lowercase p_ parameter names and an unqualified function name. Every other
    ' table type keeps the @-prefixed names and the dbo procedure.
    Select Case table.TableType
      Case IGis.TableType.PostGis
        pKnoten = "p_knoten"
        pInFliess = "p_infliessrichtung"
        pTmpPraefix = "p_tmppraefix"
        pSessionId = "p_sessionid"
        storedProc = "cynodor_kanten_strangverfolgung_gesamt"
        sessionId = sessionId
    End Select

    parameters.Add(New DataParameter With {.Name = pKnoten, .Value = knoten})
    parameters.Add(New DataParameter With {.Name = pInFliess, .Value = inFliessrichtung})
    parameters.Add(New DataParameter With {.Name = pTmpPraefix, .Value = tmpPraefix})
    parameters.Add(New DataParameter With {.Name = pSessionId, .Value = sessionId})

    Dim liste As List(Of String) = db.GetList(storedProc, CommandType.StoredProcedure, parameters)
    Dim tmp_idTable As String = ""
    Dim tmp_table As String = ""

    ' Returned names are sorted by case-insensitive prefix. If several names share a prefix, the
    ' last one wins, and names matching neither prefix are ignored.
    For Each item As String In liste
      If item.StartsWithIC("VerfolgungKantenIDs") Then
        tmp_idTable = item
      ElseIf item.StartsWithIC("VerfolgungKanten_") Then
        tmp_table = item
      End If
    Next

    ' The result table is prepared before the ID table is dropped.
    PrepareTempTable(tmp_table, "Schacht", "Profil_K")
    db.DropTable(tmp_idTable, "")
  End Sub
End Class
