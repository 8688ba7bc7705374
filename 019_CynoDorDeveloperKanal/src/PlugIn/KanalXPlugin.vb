' Decides the label, enabled state and click action of special dialog buttons, keyed by the macro
' value stored on each control. For the film button, it counts FilmObjekte rows whose
' Objektbezeichnung matches the current record and whose Typ matches a code derived from the
' record's Objektart and Typ. The current record is the first row of the background data table for
' the current selection. It is re-read on every value lookup. The nested Tables and Dialog classes
' hold the table and column names and the action keys used for matching.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis

Namespace PlugIn
  Public Class KanalXPlugin
    Inherits Contracts.BasePlugIn

    ''' <summary>
    ''' The control's Text1 acts as a format string, and the film count fills its {0} slot, so Text1
    ''' "Filme ({0})" with a count of 3 gives "Filme (3)". Other actions leave the incoming caption
    ''' untouched.
    ''' </summary>
    Protected Overrides Sub SpecialButtonGetCaption(ctlInfo As IGcfControlInfo, ByRef caption As String)
      Dim value As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.GroovyMacro)

      Select Case value
        Case Dialog.Kanten.SpecialActionFilmStarter
          Dim count As Integer = GetCountFilmObjekte(GetStringValueFromCurrentRow("Objektbezeichnung"),
                                                         GetIntValueFromCurrentRow("Objektart"), GetIntValueFromCurrentRow("Typ"))
          caption = String.Format(ctlInfo.Text1, count)
      End Select
    End Sub

    ''' <summary>
    ''' The film button is enabled only when at least one matching film object exists. The node and
    ''' connection buttons are always enabled. Any other action, such as ReSelect, keeps the enabled
    ''' value it was passed.
    ''' </summary>
    Protected Overrides Sub SpecialButtonGetEnabled(ctlInfo As IGcfControlInfo, ByRef enabled As Boolean)
      Dim value As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.GroovyMacro)

      Select Case value
        Case Dialog.Kanten.SpecialActionFilmStarter
          Dim count As Integer = GetCountFilmObjekte(GetStringValueFromCurrentRow("Objektbezeichnung"),
                                                         GetIntValueFromCurrentRow("Objektart"), GetIntValueFromCurrentRow("Typ"))
          enabled = count > 0
        Case Dialog.Kanten.SpecialActionKnotenAblauf, Dialog.Kanten.SpecialActionKnotenZulauf,
           Dialog.Kanten.SpecialActionAnschlussObjektbezeichnung
          enabled = True
      End Select
    End Sub

    ''' <summary>
    ''' Only the film action has a handler. Every other macro value is ignored on click.
    ''' </summary>
    Protected Overrides Sub SpecialButtonExecute(ctlInfo As IGcfControlInfo)
      Dim value As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.GroovyMacro)

      Select Case value
        Case Dialog.Kanten.SpecialActionFilmStarter
          DvdStarter(ctlInfo)
        Case Else
          'Do nothing
      End Select
    End Sub

    ''' <summary>
    ''' Schacht and Anschlusspunkt inherit Knoten's column constants and shadow only Name.
    ''' Tables.Schacht.ColId is therefore still "KnotenID", while its Name is "Schacht".
    ''' </summary>
    Class Tables
      Class Kanten
        Public Const Name As String = "Kanten"
        Public Const ColID As String = "KantenID"
        Public Const ColObjektbezeichnung As String = "Objektbezeichnung"
        Public Const ColTyp As String = "Typ"
        Public Const ColObjektart As String = "Objektart"
        Public Const ColKnotenZulauf As String = "KnotenZulauf"
        Public Const ColKnotenZulaufTyp As String = "KnotenZulaufTyp"
        Public Const ColKnotenAblauf As String = "KnotenAblauf"
        Public Const ColKnotenAblaufTyp As String = "KnotenAblaufTyp"
        Public Const ColAnschlussObjektbezeichnung As String = "AnschlussObjektbezeichnung"
        Public Const ColAnschlussObjektbezeichnungTyp As String = "AnschlussObjektbezeichnungTyp"
      End Class

      Class Knoten
        Public Const Name As String = "Knoten"
        Public Const ColId As String = "KnotenID"
        Public Const ColObjektbezeichnung As String = "Objektbezeichnung"
      End Class

      Class Schacht
        Inherits Knoten
        Public Shadows Const Name As String = "Schacht"
      End Class

      Class Anschlusspunkt
        Inherits Knoten
        Public Shadows Const Name As String = "Anschlusspunkt"
      End Class

      Class FilmObjekte
        Public Const Name As String = "FilmObjekte"
        Public Const ColId As String = "FilmObjekteID"
        Public Const ColObjektbezeichnung As String = "Objektbezeichnung"
        Public Const ColTyp As String = "Typ"
      End Class
    End Class

    Class Dialog
      Class Kanten
        Public Const SpecialActionFilmStarter As String = "FilmStarter"
        Public Const SpecialActionReSelect As String = "ReSelect"
        Public Const SpecialActionKnotenZulauf As String = "KnotenZulauf"
        Public Const SpecialActionKnotenAblauf As String = "KnotenAblauf"
        Public Const SpecialActionAnschlussObjektbezeichnung As String = "AnschlussObjektbezeichnung"
      End Class
    End Class

    ''' <summary>
    ''' The object name is quoted through HandleQuotes, and the derived type code goes into the SQL
    ''' as a plain integer. If the scalar result cannot be converted, the count becomes -1. That
    ''' value disables the button, because -1 &gt; 0 is false, but it still appears in the caption.
    ''' </summary>
    Private Function GetCountFilmObjekte(objektBez As String, objektart As Integer, typ As Integer) As Integer
      Dim tableFilmObjekte As IGisData.ITable = DataGis.Table("FilmObjekte")
      Dim anlagentyp As Integer = GetAnlagentyp(objektart, typ)

      Dim result As Integer = tableFilmObjekte.ExecuteScalar(
                    String.Format("SELECT Count(*) FROM {0} WHERE {1} = {2} and {3}= {4}",
                                  tableFilmObjekte.NameSql, tableFilmObjekte.Column("Objektbezeichnung").NameSql,
                                  tableFilmObjekte.HandleQuotes(objektBez), tableFilmObjekte.Column("Typ").NameSql,
                                  anlagentyp), True).ConvertToInt(-1)

      Return result
    End Function

    Private Sub DvdStarter(ctlInfo As IGcfControlInfo)
      Throw New NotImplementedException("Player muss für 64 bit neu implementiert werden")
    End Sub

    ''' <summary>
    ''' For Objektart 1, typ 0 maps to 1 and typ 1 to 3 maps to 2. For Objektart 2, typ 0 or 1 maps
    ''' to 3 and typ 2 maps to 4. Every other combination falls through to 0. For example, Objektart
    ''' 1 with typ 5 matches no inner case, leaves both Select blocks and returns 0.
    ''' </summary>
    Private Function GetAnlagentyp(objektart As Integer, typ As Integer) As Integer
      Select Case objektart
        Case 1
          Select Case typ
            Case 0
              Return 1
            Case 1, 2, 3
              Return 2
          End Select
        Case 2
          Select Case typ
            Case 0, 1
              Return 3
            Case 2
              Return 4
          End Select

      End Select
      Return 0
    End Function

    ''' <summary>
    ''' Returns Nothing when the table has no rows. Unlike GetFirstRowFromDataTable, it reads Rows
    ''' without a null check, so GetCurrentDt must return a table here.
    ''' </summary>
    Private Function GetCurrentRow() As DataRow
      Dim row As DataRow = Nothing
      Dim dt As DataTable = GetCurrentDt()

      If dt.Rows.Count > 0 Then
        row = dt.Rows(0)
      End If

      Return row
    End Function

    Private Function GetFirstRowFromDataTable(dt As DataTable) As DataRow
      Dim row As DataRow = Nothing

      If dt.IsNull Then
        Return row
      End If

      If dt.Rows.Count > 0 Then
        row = dt.Rows(0)
      End If

      Return row
    End Function
    Private Function GetCurrentDt() As DataTable
      Return KarteiBl.GetBackgroundDataTable(KarteiBl.GetSelectionNameCurrent())
    End Function

    ''' <summary>
    ''' With a Nothing row this returns Nothing. With a present row, "" is passed as the fallback
    ''' value for the lookup.
    ''' </summary>
    Private Function GetStringValueFromRow(name As String, row As DataRow) As String
      Dim result As String = Nothing

      If row.IsNotNull Then
        result = row.GetString(name, "", DataRowVersion.Default)
      End If

      Return result
    End Function

    ''' <summary>
    ''' A Nothing row leaves the Integer at its default of 0, the same value passed as the lookup
    ''' fallback.
    ''' </summary>
    Private Function GetIntValueFromRow(name As String, row As DataRow) As Integer
      Dim result As Integer

      If row.IsNotNull Then
        result = row.GetInt32(name, 0, DataRowVersion.Default)
      End If

      Return result
    End Function

    Private Function GetBoolValueFromRow(name As String, row As DataRow) As Boolean
      Dim result As Boolean

      If row.IsNotNull Then
        result = row.GetBoolean(name, False, DataRowVersion.Default)
      End If

      Return result
    End Function

    Private Function GetDecimalValueFromRow(name As String, row As DataRow) As Decimal
      Dim result As Decimal

      If row.IsNotNull Then
        result = row.GetDecimal(name, 0, DataRowVersion.Default)
      End If

      Return result
    End Function

    ''' <summary>
    ''' Each call fetches the current table and row again. Computing one caption therefore reads it
    ''' three times, once per column.
    ''' </summary>
    Private Function GetStringValueFromCurrentRow(name As String) As String
      Return GetStringValueFromRow(name, GetCurrentRow())
    End Function

    Private Function GetIntValueFromCurrentRow(name As String) As Integer
      Return GetIntValueFromRow(name, GetCurrentRow())
    End Function

  End Class
End Namespace
