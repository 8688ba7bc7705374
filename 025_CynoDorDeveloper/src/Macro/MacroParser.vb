' Runs a macro SQL statement against a mixed GIS data source. Placeholders are resolved first:
' {alias} becomes a real table name, [alias] becomes a SQL column name of the base table, and
' @variable becomes a value evaluated in MapInfo. The statement kind, read from its first keyword,
' then decides the next step. A SELECT opens a result table, builds a selection or makes a hidden
' temp table. INSERT, UPDATE, DELETE and MERGE run directly on the base table. Placeholders are
' always found in the original text while replacements pile up in cmdString, so resolved names are
' never searched again.
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports CynoDor.Gis
Imports CynoDor.Contracts.Gis
Imports CynoDor.Shared.Error
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData.Config

Namespace Macro

  Public Class MacroParser
    ''' <summary>
    ''' Unkown is returned when no known keyword starts the statement; both GetBaseTableFromSql and
    ''' DoSql reject it with a warning.
    ''' </summary>
    Private Enum SqlCmdMode
      Unkown
      [Select]
      Insert
      Update
      Merge
      Delete
    End Enum

    ''' <summary>
    ''' Returns the read-only state of the base table or the outcome of the open, selection or
    ''' execute step. Invalid input is reported as a WarningException rather than as False.
    ''' </summary>
    Public Function DoSql(sqlCommand As String, destTablename As String, noSelect As Boolean, doLink As Boolean, hide As Boolean) As Boolean
      Dim result As Boolean
      Dim message As String = ""

      DebugLog($" START **** sqlCommand='{sqlCommand}' destTable='{destTablename}' noSelect='{noSelect}' doLink='{doLink}' hide='{hide}'")

      If sqlCommand.IsEmpty() Then
        Throw New WarningException("DoSQL: SqlCommand ist leer!")
      End If

      Dim mix = Info.MixDataGis

      If mix.IsNull Then
        Throw New WarningException($"DoSQL: Es wird ein Gis vom Typ [MixGis] benötigt {Info.DataGis.GisType.GetEnumName()} {Environment.NewLine}{sqlCommand.Highlight()}")
      End If

      ' Linking selects into the base table, while hide only creates an unopened temp table, so
      ' the two flags exclude each other.
      If doLink AndAlso hide Then
        Throw New WarningException($"DoSQL: [Hide] und [Dolink] können nicht zusammen verwendet werden {Environment.NewLine}{sqlCommand.Highlight()}")
      End If

      Dim cmdString As String = sqlCommand

      DebugLog("1 Vor Tabellencheck")

      ' ********************** alle Tabellenaliase (mit {} umschlossen) in Tabellennamen ersetzen
      Dim mode = GetSqlMode(sqlCommand)
      ' The base table is derived before aliases are replaced, so it may still be an alias name at
      ' this point.
      Dim baseTableName As String = GetBaseTableFromSql(sqlCommand, mode)

      If baseTableName.IsEmpty() Then
        Throw New WarningException($"DoSQL: Basistabelle darf nicht leer sein! {Environment.NewLine}{sqlCommand.Highlight()}")
      End If

      ' Each distinct {name} occurrence is resolved once. Every referenced table must already be
      ' open, or the whole call fails before anything runs.
      For Each tblAlias As String In sqlCommand.FindRegExDistinct("{(\w*)}")
        Dim tbl = mix.Table(tblAlias.StripBrackets)

        If Not tbl.Open Then
          Throw New WarningException($"DoSQL: Tabelle {tbl.Name.Highlight} ist nicht geöffnet! {Environment.NewLine}{sqlCommand.Highlight()}")
        End If

        Dim tblName As String
        Select Case tbl.TableType
          Case IGis.TableType.Native
            ' Native tables are uploaded to the database under the name plus "_DoSql", tied to the
            ' base table's GisId. The query then refers to the database copy, so it can join them
            ' with DBMS tables.
            Dim userTableName = $"{tbl.Name}_DoSql"

            ' Safety Checkin TempTable
            Dim DBUserTableName = mix.FormatUserTableName(userTableName)
            DebugLog("vor Tabellenupload")
            If Not (tbl.SaveAsDbmsTable(tbl.Name, userTableName, CType(mix, CynoDor.Gis.BaseDataGis).TableManager.GetBaseTable(baseTableName, False).GisId, message)) Then
              Throw New WarningException($"DoSQL: Tabelle {tbl.Name.Highlight} konnte nicht in der Datenbank gespeichert werden! {Environment.NewLine}{message}{Environment.NewLine}{sqlCommand.Highlight}")
            End If
            DebugLog("nach Tabellenupload")
            tblName = DBUserTableName ' wird an Mapinfo übergeben!

          Case Else
            ' DB-Tabellen referenzieren!
            tblName = $"{tbl.NameSql}"

        End Select

        cmdString = cmdString.Replace(tblAlias, tblName)

        If baseTableName.IsEqual(tblAlias, True) Then
          baseTableName = tblName
        End If
      Next

      DebugLog("2 Nach Tabellencheck")

      ' ********************************************************************* alle Aliase von Basis-Spalten ersetzen
      For Each colAict As String In sqlCommand.FindRegExDistinct("\[(\w*)\]")
        ' Column aliases are always resolved against the base table. A [col] that belongs to
        ' another joined table is looked up on the base table too.
        Dim colName As String = mix.Table(baseTableName).Column(colAict.StripBrackets).NameSql

        cmdString = cmdString.Replace(colAict, colName)
      Next
      DebugLog("3 Nach Spaltenersetzung")

      ' ********************************************************************* alle Variablen ersetzen
      For Each variable In sqlCommand.FindRegExDistinct("(@(.*?))(?= |$|\)|,)")
        Dim varValue As String = GetVariableFromMI(mix, variable, sqlCommand)
        ' The type comes from the first three letters after @, lower-cased. PadRight stops
        ' Substring from throwing on short names: "@x" becomes "x  " and falls to the unsupported
        ' case.
        Select Case variable.Trim("@"c).PadRight(3).Substring(0, 3).ToLower
          Case "int", "dec"

          Case "dat", "str"
            ' Dates and strings are quoted by the base table's own quoting rules. Numbers are
            ' inserted exactly as MapInfo evaluated them.
            varValue = mix.Table(baseTableName).HandleQuotes(varValue)
          Case "log"
            varValue = If(varValue.ToBool, "1", "0")
          Case Else
            Throw New WarningException($"Variable wird nicht unterstützt: {variable.Highlight} {Environment.NewLine}{sqlCommand.Highlight}")

        End Select
        ' The lookahead stops "@strA" from replacing the start of "@strAB". The lambda makes the
        ' value literal, so a "$" in it is not read as a substitution group.
        cmdString = Regex.Replace(cmdString, Regex.Escape(variable.Trim) & "(?= |$|\)|,)", Function(m) varValue)

      Next

      DebugLog("4 Nach Variablenersetzung")

      ' result is reused as the read-only flag of the base table and stays False when the table is
      ' not open in MapInfo. The SELECT path passes it on as the open mode, and the write modes
      ' refuse to run when it is True.
      If mix.MiDataGis.Table(baseTableName).Open Then
        result = mix.MiDataGis.Table(baseTableName).ReadOnly
      End If

      DebugLog("Vor Tabelle öffnen")
      Select Case mode

        Case SqlCmdMode.Select ' ********************************************************* als Select
          ' Writing a selection into its own source table is rejected. A missing destination is
          ' only allowed when linking into the base table's selection.
          If destTablename.IsNotEmpty AndAlso destTablename = baseTableName Then
            Throw New WarningException($"DoSQL: Zieltabelle darf nicht gleich der Basistabelle sein {destTablename.Highlight} {Environment.NewLine}{sqlCommand.Highlight}")
          End If

          If destTablename.IsEmpty AndAlso Not doLink Then
            Throw New WarningException($"DoSQL: Zieltabelle muss angegeben werden! {Environment.NewLine}{sqlCommand.Highlight}")
          End If

          If doLink Then
            result = OpenTableMIAndSelectFromBaseTable(mix, baseTableName, destTablename, cmdString)
            DebugLog("Nach Tabelle öffnen und selektieren")

          ElseIf Not hide Then
            result = OpenTableMI(mix, baseTableName, destTablename, cmdString, result)
            DebugLog("Nach Tabelle öffnen")
            If Not noSelect Then
              result = mix.MiDataGis.CreateSelectionMiFromTable(destTablename, "")
              DebugLog("Nach Tabelle selektieren")
            End If
          Else
            ' Any open table with the destination name is closed first, so the temp table can take
            ' that name.
            mix.Table(destTablename).Close()
            result = mix.CreateTempTable(baseTableName, destTablename, cmdString, False).IsNotNull
            DebugLog("Nach Temp-Tabelle erstellen")
          End If

        Case SqlCmdMode.Insert,
             SqlCmdMode.Update,
             SqlCmdMode.Delete,
             SqlCmdMode.Merge

          If result Then 'bedeutet Schreibschutz
            Throw New WarningException($"DoSQL: {mode.ToString.Highlight} ist bei der schreibgeschützten Tabelle {baseTableName.Highlight} nicht möglich! {Environment.NewLine}{sqlCommand.Highlight}")
          End If

          ' Write statements run straight on the resolved base table; no temp table or selection
          ' is involved.
          result = mix.Table(baseTableName).Execute(cmdString, False)

        Case Else
          Throw New WarningException($"DoSQL: Unbekannter SQL-Modus!  {Environment.NewLine}{sqlCommand.Highlight}")

      End Select

      DebugLog("END **************************************************************************")
      Return result

    End Function

    ''' <summary>
    ''' Runs the query into a temp table named SelectionTmp and builds a selection from it on the
    ''' base table. Finally always closes SelectionTmp, on success or error, so the fixed name is
    ''' free for the next call.
    ''' </summary>
    Private Function OpenTableMIAndSelectFromBaseTable(dataGis As Gis.Mix.Data, baseTableName As String, destTableName As String, sqlSelect As String) As Boolean
      Try
        DebugLog("OpenTableMIAndSelectFromBaseTable: Start")
        ' SelectionTmp and the destination are closed up front, in case a previous run left them
        ' open.
        dataGis.Table("SelectionTmp").Close()
        If destTableName.IsNotEmpty Then
          dataGis.Table(destTableName).Close()
        End If

        dataGis.CreateTempTable(baseTableName, "SelectionTmp", sqlSelect, False)
        DebugLog("OpenTableMIAndSelectFromBaseTable: vor selektieren")
        Dim res = dataGis.CreateSelectionMiFromTable("SelectionTmp", baseTableName, destTableName)
        DebugLog("OpenTableMIAndSelectFromBaseTable: End")

        Return res
      Catch ex As Exception
        Throw
      Finally
        dataGis.Table("SelectionTmp").Close()
      End Try
    End Function
    ''' <summary>
    ''' Creates the query result as a temp table and opens it under destTableName, with the
    ''' read-only flag taken from the base table.
    ''' </summary>
    Private Function OpenTableMI(mixDataGis As Gis.Mix.Data, baseTableName As String, destTableName As String, sqlSelect As String, [readOnly] As Boolean) As Boolean
      DebugLog("OpenTableMI: Start")

      Dim result As Boolean
      ' "Select autocol " is a macro shortcut. Only its first "autocol" becomes "*", and the
      ' column list for the DBMS query then comes from the base table's query columns.
      Dim bSelAutoCol As Boolean = sqlSelect.StartsWithIC("Select autocol ")

      If bSelAutoCol Then
        sqlSelect = New Regex("autocol", RegexOptions.IgnoreCase).Replace(sqlSelect, "*", 1)
      End If

      Try
        mixDataGis.Table(destTableName).Close()

        Dim tmpTab = mixDataGis.CreateTempTable(baseTableName, destTableName, sqlSelect, False)

        ' The table is opened from the statement of the created temp table. CloseIfOpen replaces
        ' any table already open under that name.
        Dim tableParams = New IGisData.ITable.TableParams() With {
          .TableType = tmpTab.TableType,
          .DbmsOpenType = IGisData.ITable.DbmsOpenType.FromStatement,
          .DbmsQuery = If(bSelAutoCol, Info.GetQueryColumns(baseTableName, True), ""),
          .DbmsId = tmpTab.GisId,
          .CloseIfOpen = True,
          .ReadOnly = [readOnly],
          .Name = destTableName
        }
        result = mixDataGis.Table(destTableName).OpenTable(tableParams)

      Catch e As Exception
        ' Any failure is rethrown with the destination name, the inner exception's message when
        ' there is one, and the highlighted query.
        Throw New Exception($"DoSQL: Die Abfrage {destTableName.Highlight} konnte nicht in Mapinfo geöffnet werden! {Environment.NewLine}" &
                            If(e.InnerException.IsNotNull, $"{e.InnerException.Message}{Environment.NewLine}", "") & $"{Environment.NewLine}Abfrage: {sqlSelect.Highlight}", e)
      End Try
      DebugLog("OpenTableMI: End")
      Return result

    End Function

    ''' <summary>
    ''' The @ and surrounding spaces are stripped, and the bare name is evaluated by MapInfo. Any
    ''' evaluation error becomes a warning naming the variable.
    ''' </summary>
    Private Function GetVariableFromMI(dataGis As Gis.Mix.Data, varName As String, sqlCommand As String) As String
      Try
        Dim varValue = dataGis.MiDataGis.MiEval(varName.Trim("@"c, " "c))

        Return varValue

      Catch e As Exception
        Throw New WarningException($"DoSQL: Wert der Variablen {varName.Highlight} konnte nicht ermittelt werden! {Environment.NewLine}{sqlCommand.Highlight}")

      End Try
    End Function

    ''' <summary>
    ''' Finds the keyword for the mode and takes the next word after it, up to a space or comma,
    ''' with brackets and quotes removed. For "SELECT a FROM {t} WHERE x", " FROM " matches and "{t}
    ''' WHERE x" remains, which gives "t".
    ''' </summary>
    Private Function GetBaseTableFromSql(sqlSelect As String, sqlCmdMode As SqlCmdMode) As String
      Dim s As String
      Select Case sqlCmdMode
        Case SqlCmdMode.Select, SqlCmdMode.Delete
          s = " from "
        Case SqlCmdMode.Insert
          s = " into "
          ' An INSERT without INTO falls back to the word after "insert".
          If Not Regex.IsMatch(sqlSelect, "\sinto\s", RegexOptions.IgnoreCase) Then s = "insert "
        Case SqlCmdMode.Update
          s = "update "
        Case SqlCmdMode.Merge
          s = "merge "
        Case Else
          Throw New WarningException($"DoSQL: Unbekannter SQL-Modus!  {Environment.NewLine}{sqlSelect.Highlight}")
      End Select

      ' Spaces in the keyword become \s, so tabs or line breaks around it also match. Each \s
      ' matches one character, so s.Length still skips exactly the matched keyword.
      Dim mKeyword As Match = Regex.Match(sqlSelect, s.Replace(" ", "\s"), RegexOptions.IgnoreCase)
      If Not mKeyword.Success Then
        Throw New WarningException($"DoSQL: Basistabelle konnte nicht ermittelt werden! {Environment.NewLine}{sqlSelect.Highlight}")
      End If
      Dim iPosStartBaseTable As Integer = mKeyword.Index
      Dim remain As String = sqlSelect.Substring(iPosStartBaseTable + s.Length).Trim

      Dim iPosEndBaseTable As Integer = remain.IndexOfAny({" "c, ","c})
      If iPosEndBaseTable < 0 Then
        iPosEndBaseTable = remain.Length
      End If

      Return remain.Substring(0, iPosEndBaseTable).StripBrackets
    End Function

    ''' <summary>
    ''' Only the statement's start is checked. Leading whitespace or a comment before the keyword
    ''' yields Unkown.
    ''' </summary>
    Private Function GetSqlMode(sqlSelect As String) As SqlCmdMode
      If sqlSelect.StartsWithIC("Select") Then Return SqlCmdMode.Select
      If sqlSelect.StartsWithIC("Insert") Then Return SqlCmdMode.Insert
      If sqlSelect.StartsWithIC("Update") Then Return SqlCmdMode.Update
      If sqlSelect.StartsWithIC("Delete") Then Return SqlCmdMode.Delete
      If sqlSelect.StartsWithIC("Merge") Then Return SqlCmdMode.Merge

      Return SqlCmdMode.Unkown
    End Function

    Private Sub DebugLog(txt As String)
      Info.Debug.Write($"DoSQL: {txt}", NameOf(MacroParser))
    End Sub


  End Class

  Public Module Helpers
    <Extension()>
    Public Function StripBrackets(str As String) As String
      ' Removes every brace, square bracket and double quote anywhere in the text, not only at the
      ' ends.
      Return str.Replace("{", "").Replace("}", "").Replace("[", "").Replace("]", "").Replace(Chr(34), "")
    End Function

    <Extension()>
    Public Function FindRegExDistinct(str As String, regExPattern As String) As IEnumerable(Of String)
      ' Keeps the trimmed matches in first-seen order. Duplicates are compared with case-sensitive
      ' string equality, so "{T}" and "{t}" both stay.
      Dim result As New List(Of String)
      Dim matchCollection As MatchCollection = Regex.Matches(str, regExPattern)
      For Each m As Match In matchCollection
        If Not result.Contains(m.Value.Trim) Then result.Add(m.Value.Trim)
      Next

      Return result
    End Function
  End Module

End Namespace
