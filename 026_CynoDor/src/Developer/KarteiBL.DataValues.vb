Option Explicit On
Option Strict On

Imports CynoDor.Contracts
Imports CynoDor.Contracts.Gis.IGisData
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Shared.Error
Imports System.IO
Imports CynoDor.Shared
Imports CynoDor.Extensions

Namespace Developer
Partial Public Class KarteiBL
    Implements IKarteiBl

#Region "interface IKarteiBl"

#Region "Update"

    ''' <summary>
    ''' Reads the value shown by a control. A control with an empty DbSpalte takes the value
    ''' computed for its Id. MultiTextBox reads the column named in its Funktion Attribut item
    ''' rather than DbSpalte.
    ''' </summary>
    Public Overridable Function GetDataValue(controlinfo As GcfControlInfo) As Object _
  Implements IKarteiBl.GetDataValue

        Try
            Select Case controlinfo.Typ
                Case "Label"
                    If controlinfo.DbSpalte = "" Then 'Wert aus Funktion;
                        Return UpdateFunctionsBL.GetTempFunctionValue(controlinfo.Id) 'für variable bzw. dynamische  Labels
                    Else 'Wert aus DB anzeigen; 
                        Return GetCurrentValue(controlinfo.DbSpalte)
                    End If

                Case "EditBox", "BrowseBox", "BrowseFileBox", "CheckBox", "DropList", "DropTable", "StyleBox", "TreeBox"  'Wert aus DB anzeigen
                    If controlinfo.DbSpalte = "" Then 'Wert aus Funktion;
                        Return UpdateFunctionsBL.GetTempFunctionValue(controlinfo.Id) 'für variable bzw. dynamische  Labels
                    Else 'Wert aus DB anzeigen;
                        Return GetCurrentValue(controlinfo.DbSpalte)
                    End If

                Case "MultiTextBox"

                    Dim funkTab = controlinfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Attribut)
                    Return GetCurrentMemoValue(funkTab)

                Case Else
                    Dim errString = CynoDor.Resources.Resources.ERR_0026
                    errString = String.Format(errString, "GetDataValue")
                    Throw New NotSupportedException(controlinfo.DebugInfo() & errString)
            End Select

        Catch ex As Exception
            ' Every failure, including the NotSupportedException above, reaches the caller as a
            ' plain Exception with the debug info prefixed. The original stays in InnerException.
            Throw New Exception(controlinfo.DebugInfo() & ex.Message, ex)

        End Try

    End Function

    ''' <summary>
    ''' Writes a value for simple control types. Drop tables, style boxes and tree boxes go through
    ''' SetTableDataValue and are rejected here. Read-only mode, or a BeforeSetDataValue handler
    ''' that cancels, leaves the data unchanged and returns the value currently stored.
    ''' </summary>
    Public Overridable Function SetDataValue(controlinfo As GcfControlInfo, ByRef value As String, ByRef exceptionMessage As String) As String _
    Implements IKarteiBl.SetDataValue
        Select Case controlinfo.Typ
            Case "EditBox", "BrowseBox", "BrowseFileBox", "CheckBox", "DropList", "MultiTextBox"
                If IsReadOnly Then 'Zugrifssperre oder Beladen mit Datensatzverweis geladen? Dann nur Anzeige;
                    Return CStr(GetDataValue(controlinfo))
                End If

                'execute BeforeSetDataValue-Event
                Dim cancel As Boolean
                RaiseEvent BeforeSetDataValue(controlinfo, value, cancel)
                If cancel Then
                    Return CStr(GetDataValue(controlinfo))
                End If

                Dim newValue As String
                If controlinfo.Typ = "MultiTextBox" Then
                    'Reservefelder; 
                    Dim columnName = controlinfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Attribut)
                    newValue = SetCurrentValue(columnName, value, exceptionMessage, "MultiTextBox")

                Else
                    'normale Datenfelder;
                    newValue = SetCurrentValue(controlinfo.DbSpalte, value, exceptionMessage)
                End If

                'execute AfterSetDataValue-Event
                RaiseEvent AfterSetDataValue(controlinfo, CStr(GetDataValue(controlinfo)))

                'execute CheckBoxExecute-Event
                If controlinfo.Typ = "CheckBox" Then
                    'update parent value
                    Dim parentControl = controlinfo
                    ' CBool throws unless the written value is Boolean text or a number.
                    RaiseEvent CheckBoxExecute(parentControl, CBool(newValue))
                End If

                Return newValue

            Case Else
                Throw New NotSupportedException(controlinfo.DebugInfo() & CynoDor.Resources.Resources.ERR_0027)
        End Select

    End Function

    ''' <summary>
    ''' Returns Nothing on every path; an error from the write comes back only through
    ''' exceptionMessage. A BeforeSetTableDataValue handler that cancels stops the call before
    ''' anything is written.
    ''' </summary>
    Public Overridable Function SetTableDataValue(controlInfo As GcfControlInfo, valRow As DataRow, ByRef exceptionMessage As String) As String _
    Implements IKarteiBl.SetTableDataValue
        'execute BeforeSetTableDataValue-Event
        Dim cancel As Boolean
        RaiseEvent BeforeSetTableDataValue(controlInfo, valRow, cancel)
        If cancel Then
            Return Nothing
        End If

        Select Case controlInfo.Typ
            Case "DropTable"

                'get dim from dropTableInfo
                Dim dropTableInfo = GetDropTableInfo(controlInfo)
                ' The stored value is the lookup key from the selected row, not its display text.
                Dim newValue = SetCurrentValue(controlInfo.DbSpalte, valRow(dropTableInfo.LinkTabKeyColName).ToString, exceptionMessage)

                'execute AfterSetDataValue-Event
                If exceptionMessage.IsNull Then
                    RaiseEvent AfterSetTableDataValue(controlInfo, valRow)
                    'update all RowData
                    UpdateTableDataValue(controlInfo, valRow, exceptionMessage)
                End If

            Case "StyleBox"
                'get dim from dropTableInfo
                Dim dropTableInfo = GetDropTableInfo(controlInfo)
                Dim newValue = SetCurrentValue(controlInfo.DbSpalte, valRow(dropTableInfo.LinkTabKeyColName).ToString, exceptionMessage)

                'execute AfterSetTableDataValue-Event
                If exceptionMessage.IsNull Then
                    RaiseEvent AfterSetTableDataValue(controlInfo, valRow)
                    'update all RowData
                    UpdateTableDataValue(controlInfo, valRow, exceptionMessage)
                End If

            Case "TreeBox"
                'TypenId steht in valRow im LinkTabKeyColName des DropTableInfo Arrays;
                'source dim 
                Dim mainTabKeyColName = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkTabKeyColName)
                ' TreeBox reads its key column from its own LinkTabKeyColName item, because
                ' GetDropTableInfo accepts only DropTable and StyleBox.
                Dim newValue = SetCurrentValue(controlInfo.DbSpalte, valRow(mainTabKeyColName).ToString, exceptionMessage)
                'execute AfterSetTableDataValue-Event
                If exceptionMessage.IsNull Then
                    RaiseEvent AfterSetTableDataValue(controlInfo, valRow)
                    'update allRowData
                    UpdateTableDataValue(controlInfo, valRow, exceptionMessage)
                End If

            Case Else
                Throw New NotSupportedException(controlInfo.DebugInfo() & String.Format(CynoDor.Resources.Resources.ERR_0026, "SetDropTableDataValue"))
        End Select

        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Only the control bound to the dialog's key column is checked; for any other control Nothing
    ''' is returned. The new value is compared with the stored original of the first main-table row.
    ''' </summary>
    Public Function CheckPrimaryKey(ctlInfo As GcfControlInfo, value As Object) As String _
    Implements IKarteiBl.CheckPrimaryKey

        If DlgInfo.Schluesselspalte = ctlInfo.DbSpalte Then
            'prüfen, ob selbe Kartei existiert ;
            Dim dt = GetMainDataTable()
            Dim origValue = GetOriginalValue(dt.Rows(0), ctlInfo.DbSpalte)
            If origValue <> Convert.ToString(value) Then
                'new value -> check
                'necessary, when other than mapped id (ID_XY); then check later while saveing data; 
                Return CheckPrimaryKey(DlgInfo.Tabelle, ctlInfo.DbSpalte, CStr(value))
            End If

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a warning text when the table already holds a row with this value in colName,
    ''' otherwise Nothing. The temporary table is closed before returning.
    ''' </summary>
    Private Function CheckPrimaryKey(tableName As String, colName As String, value As String) As String

        Dim existMsg As String = Nothing
        Dim t = DataGis.CreateTempTable(tableName, "tmpPrimaryCol", colName, value, True)
        If t.IsNotNull Then
            If t.Rows.Count > 0 Then
                existMsg = String.Format(CynoDor.Resources.Resources.WRN_0011, colName, DlgInfo.Tabelle, Environment.NewLine, value)
            End If
            t.Close()
        End If
        Return existMsg
    End Function

    Private Function GetOriginalValue(row As DataRow, colName As String) As String
        Dim objValue As Object
        ' A row added since the last accept has no Original version, so its current value is used.
        ' DBNull becomes an empty string.
        If row.HasVersion(DataRowVersion.Original) Then
            objValue = row(colName, DataRowVersion.Original)
        Else
            objValue = row(colName)
        End If

        If objValue IsNot DBNull.Value Then
            Return objValue.ToString
        Else
            Return ""
        End If
    End Function

    Private Sub UpdateTableDataValue(controlInfo As GcfControlInfo, valRow As DataRow, ByRef exceptionMessage As String)
        'get linkControlColname;
        Dim linkControlColName = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkControlColName)

        ' The LIKE on the Funktion text is a substring match, so a search for id 1 also finds
        ' controls linked to id 12; the loop below re-checks each hit exactly. The column-name
        ' query runs only when the id query returns null.
        Dim controlInfos = CType(Gcf.GetControlInfos(String.Format("DialogID={0} AND TYP='{1}' AND Funktion LIKE '*{2}={3}*'",
                                                                   DlgInfo.Id, "EditBox", CInt(IGcfControlInfo.ItemNameEnum.LinkControlId), controlInfo.Id)), GcfControlInfo())
        If controlInfos.IsNull Then
            controlInfos = CType(Gcf.GetControlInfos(String.Format("DialogID={0} AND TYP='{1}' AND Funktion LIKE '*{2}={3}*'",
                                                                   DlgInfo.Id, "EditBox", CInt(IGcfControlInfo.ItemNameEnum.LinkControlColName), linkControlColName)), GcfControlInfo())

        End If

        If controlInfos.IsNotNull Then
            'get colValues from DropInfOValue;
            For Each ctlInfo In controlInfos
                Dim doit = False
                'prüfen, ob controlId real eingetragen wurde (oder doch nur colName);
                'welchem ControlId_ dann Abgleich??
                Dim linkControlId = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkControlId)
                ' An explicit LinkControlId decides on its own; the column name is compared only
                ' when no id is set.
                If linkControlId.IsNotEmpty Then
                    If controlInfo.Id = CInt(linkControlId) Then
                        doit = True
                    End If
                Else
                    Dim currentLinkControlColName = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkControlColName)
                    If linkControlColName = currentLinkControlColName Then
                        doit = True
                    End If
                End If

                If doit Then
                    Dim linkValueColName = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkValueColName)
                    If linkValueColName.IsNotEmpty Then
                        'prüfen, ob spalte existiert;
                        If valRow.Table.Columns(linkValueColName) Is Nothing Then
                            Dim errText = String.Format(CynoDor.Resources.Resources.ERR_0028, ctlInfo.Typ.ToString, ctlInfo.Id) & vbNewLine
                            errText &= String.Format(CynoDor.Resources.Resources.ERR_0029, linkValueColName)
                            Throw New CynoDor.Shared.Error.ExceptionEx(errText)
                        Else
                            Dim newValue = SetCurrentValue(ctlInfo.DbSpalte, valRow(linkValueColName).ToString, exceptionMessage)
                            RaiseEvent RefreshData(ctlInfo.Id)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Public Function GetFirstHeaderValues(ByRef titleColumnName As String, ByRef lfdNrColumnName As String,
                                         ByVal nCount As Integer, ByRef existMore As Boolean) As DataTable _
    Implements IKarteiBl.GetFirstHeaderValues

        titleColumnName = "devTitleCol"

        Dim ueberschriftExpression As String
        'get row count
        Dim rowCount = DataGis.Table(GetSelectionNameMain).Rows.Count
        ' An nCount below 1 means all rows. Example with 50 rows: nCount 20 gives 20 rows and
        ' existMore True; nCount 80 is cut to 50 with existMore False.
        If nCount < 1 Then
            nCount = rowCount
        End If

        'existMore
        If rowCount > nCount Then
            existMore = True
        Else
            existMore = False
            nCount = rowCount
        End If

        'get table
        Dim dt = DataGis.Table(GetSelectionNameMain).GetDataTable(0, nCount, (From c As GcfDialogInfo.Column In DlgInfo.ColList Select c.Name).ToList)

        If DlgInfo.LfdNrUeberschrift Then
            lfdNrColumnName = "devLfdNrCol"
            ' Numbering is relative to the smallest row id in the fetched block. Row ids 7, 8 and
            ' 9 give "1.", "2." and "3."; gaps between row ids stay as gaps in the numbering.
            Dim lfdNrCol = New DataColumn(lfdNrColumnName, GetType(String), String.Format("{0} - Min({1}) + 1 + '.'", DataGis.RowId, DataGis.RowId)) With {
                .Caption = "LfdNr"
                }
            ' Must be added before GetHeaderExpression runs. That method skips it by the name
            ' devLfdNrCol, and it is prefixed to the caption here instead.
            dt.Columns.Add(lfdNrCol)
            ueberschriftExpression = "devLfdNrCol" & " + '  ' + " & GetHeaderExpression(dt)
        Else
            lfdNrColumnName = Nothing
            ueberschriftExpression = GetHeaderExpression(dt)
        End If
        ' Added last so the column loop in GetHeaderExpression does not include the caption column
        ' itself.
        dt.Columns.Add(titleColumnName, GetType(String), ueberschriftExpression)

        Return dt
    End Function

    Public Function GetHeaderValues(ByRef titleColumnName As String, ByRef lfdNrColumnName As String) As DataTable _
    Implements IKarteiBl.GetHeaderValues
        Dim exitMore As Boolean

        ' An nCount of 0 fetches every row, so the existMore result is not needed.
        Return GetFirstHeaderValues(titleColumnName, lfdNrColumnName, 0, exitMore)
    End Function

    ''' <summary>
    ''' Builds a DataColumn expression for the record caption. If the configured caption contains a
    ''' double quote, it is read as ';'-separated sections: quoted sections become string literals,
    ''' and the others are column names wrapped in IsNull. Example: "Nr";Name gives 'Nr' + ' ' +
    ''' IsNull(Name,'') + ' '. Without quotes, all columns except the key and devLfdNrCol are
    ''' joined, e.g. IsNull(Name,'') + '      |      ' + IsNull(Ort,'').
    ''' </summary>
    Private Function GetHeaderExpression(dt As DataTable) As String
        Dim Ueberschrift As String
        Dim Aufbau As String
        Dim Trenner As String
        Dim HdrExpression As String = ""
        Ueberschrift = DlgInfo.Ueberschrift
        If Ueberschrift.Contains(""""c) Then
            Trenner = " + "
            Dim Sections As String() = Ueberschrift.Split(New Char() {";"c})
            For Each Section As String In Sections
                Ueberschrift = Section
                If InStr(Ueberschrift, """", CompareMethod.Text) > 0 Then
                    Aufbau = Ueberschrift.Replace(""""c, "'"c)
                    HdrExpression += Aufbau & " + ' ' + "
                Else
                    Aufbau = Ueberschrift.Replace(""""c, "'"c)
                    HdrExpression += "IsNull(" & Aufbau & ",'') + ' ' + "
                End If
            Next Section
        Else
            'nicht lfdNr-, nicht ID-Spalte; sondern Excptions-Spalte;
            Trenner = " + '      |      ' + "
            For Each col As DataColumn In dt.Columns

                If col.ColumnName <> DataGis.KeyColName AndAlso col.ColumnName <> "devLfdNrCol" Then
                    HdrExpression += "IsNull(" & col.ColumnName & ",'')" & Trenner
                End If
            Next
        End If

        If HdrExpression.IsNotEmpty Then
            ' TrimEnd strips trailing characters from the separator's character set, not the
            ' separator string. In the column form each term ends in ')', so the whole separator
            ' goes. In the quoted form the trim stops at a quote and leaves a final + ' ', which
            ' only adds a space.
            HdrExpression = HdrExpression.TrimEnd(Trenner.ToCharArray)
        Else
            ' With no usable terms, e.g. when only the key column was fetched, the first column's
            ' name alone is the expression.
            HdrExpression = dt.Columns(0).ColumnName
        End If

        Return HdrExpression
    End Function

    Public Function GetBrowseBoxValues(controlInfo As GcfControlInfo) As ArrayList Implements IKarteiBl.GetBrowseBoxValues
        'Abfragen, ob TabName und SpaltenName gesetzt sind, sonst Defaultwerte verwenden;
        Dim tableName As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkTabName)
        Dim colName As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkTabKeyColName)
        ' Both link settings must be set. If either is empty, both fall back to the dialog table
        ' and the control's own column.
        If tableName = "" OrElse colName = "" Then
            tableName = DlgInfo.Tabelle
            colName = controlInfo.DbSpalte
        End If
        Return DataGis.Table(tableName).Column(colName).GetValueList()
    End Function

    Public Function GetDropListValues(controlInfo As GcfControlInfo) As IEnumerable(Of ListBoxItem) Implements IKarteiBl.GetDropListValues
        Dim listId As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkListId)
        Dim selListId As Long
        ' An empty or non-numeric list id passes 0 to GetListValues.
        If listId <> "" AndAlso listId.IsNumeric Then
            selListId = CLng(listId)
        End If
        Return Gcf.GetListValues(selListId)
    End Function
#Region "Update-Help"


    ''' <summary>Gibt wichtige Bezeichnungen für Dropliste(ntabelle) zurück, die für Abfrage der Daten notwendig sind;
    ''' wird benötigt für Erzeugung der Views wie für Aufbau des Dropupdialogs.
    ''' </summary>
    ''' <param name="controlInfo"></param>
    ''' <returns></returns>
    ''' <remarks>Die Bezeichnungen werden in der Funktions-Spalte im InitControlInfo mit angehängt;
    '''     1.  Hauptschlüsselspalte (für Abfrage der Linktabellenwerte)
    '''     2.  Nachschlagetabelle
    '''     3.  KeyColName  (Schlüsselspalte der NTabelle (PK ist Nummer_ oder ID_
    '''     4.  VisibleColItem (Anzeigewert für die Dropliste; meist Bezeichnung_; dieser Wert kann auch als Colonne aus der Haupttabelle (oder verknüpften Tabelle aufgerufen werden) </remarks>

    Public Function GetDropTableInfo(controlInfo As GcfControlInfo) As DropTableInfo
        Dim ctlTyp = controlInfo.Typ
        If ctlTyp <> "DropTable" AndAlso ctlTyp <> "StyleBox" Then
            Throw New InvalidOperationException(controlInfo.DebugInfo & CynoDor.Resources.Resources.ERR_0032)
        End If

        Dim dropTableInfo As New DropTableInfo
        With dropTableInfo
            'get mainKeyColName
            .MainTabKeyColName = controlInfo.DbSpalte

            'get ntableName
            .LinkTabName = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkTabName)

            '1.get keycolname
            Dim linkTabKey = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkTabKeyColName)
            If linkTabKey <> "" Then
                .LinkTabKeyColName = linkTabKey
            Else
                ' Without a configured key column, the first column of the lookup table is the
                ' key.
                .LinkTabKeyColName = DataGis.Table(.LinkTabName).Column(0).Name
            End If

            'get linktabcolumns bzw. visiblecolum
            'get cols
            .LinkTabColumns = GcfDialogInfo.GetColListFromString(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkTabColList), ","c)

            'get drop breite
            .DropTyp = CInt(Val(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.DropTableItemsType)))     '0 = popdown panel, sonst dropdown
            ' Val reads only a leading number, so text without one gives 0 and DropWidth stays
            ' unset. Example: SpaltenAbstand 8 and width 25 give a drop width of 200.
            Dim width = CInt(Val(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.DropTableDropWidth)))
            If width > 0 Then
                .DropWidth = DlgInfo.SpaltenAbstand * width
            End If

            'set default columns -> colindex1
            'if colList not set
            If CBool(.LinkTabColumns.IsNull) Then
                .LinkTabColumns = New List(Of GcfDialogInfo.Column)
                'add colindex1
                If DataGis.Table(.LinkTabName).Columns.Count > 1 Then
                    .LinkTabColumns.Add(New GcfDialogInfo.Column With {.Name = DataGis.Table(.LinkTabName).Column(1).Name})
                Else
                    .LinkTabColumns.Add(New GcfDialogInfo.Column With {.Name = DataGis.Table(.LinkTabName).Column(0).Name})
                End If
            End If

            'set jscript function
            .LinkTabVisibleValue = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkTabVisibleColName)
        End With

        Return dropTableInfo
    End Function

    ''' <summary>Liest aus Listentabelle die verknüpften Werte aus und änsudpediert die LinkTabelle</summary>
    ''' <param name="drpInfo"></param>
    ''' <param name="dbSpalte">Verknüpfungsspalte</param>
    ''' <param name="initKartei">Initialisierungskennzeichen. Wenn true, dann liegt init-Phase vor, sonst Datenliste-Anzeige-Phase</param>
    ''' <returns>Ergebnisstabelle</returns>
    ''' <remarks></remarks>
    Public Function GetDropTableValues(drpInfo As DropTableInfo, dbSpalte As String, initKartei As Boolean, ByRef hasAlreadyInit As Boolean) As DataTable
        If drpInfo.LinkTabName = "" Then
            'Info: LinkTabName not defined;
            Throw New Exception(String.Format(CynoDor.Resources.Resources.ERR_0030, "DropTable"))
        End If

        'Prüfen, ob einzelne Tabelle oder Tab-Gruppe vorliegt;
        'einzelne: reicht
        'Gruppe: letztes Element von tabString

        'get primarytablename
        'entralcolumn -naturalmaintable!!

        Dim ntable = DataGis.Table(drpInfo.LinkTabName)
        ' The lookup table must open; otherwise a WarningException names it.
        If Not ntable.Open Then
            'table 'ntableName' wurde nicht gefunden!
            Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0030, drpInfo.LinkTabName.ToUpper, Environment.NewLine))
        End If

        Dim tempRs As DataTable
        Try

            ' In init mode with matching key types, tmpDrop holds only the lookup rows linked from
            ' the main selection. With differing types the whole lookup table is copied and
            ' hasAlreadyInit is set to True; this is the only place it changes.
            If initKartei Then
                'Dropliste updaten -> auf Gewichtung prüfen
                'selectTable = NTABELLE mit Where Hauptschlüsselbedingung(haupttabId = value)
                'linkControlId = maincontrolId (dropTable) (RefreshControls)

                'Hat die Haupttafel Informationen, die weitergegeben werden können (Sind die Daten im Datensatz vorhanden)
                'ist die linkkontrolId etwas anderes als die contro
                'Prüfung auf Drop-Id -> Ziel; Daten;
                'SELECT * FROM Haupttabelle ... oder NTS

                ' prüfen, Keyspalte <> ControlId;

                'if keySpalte not formID not dialogMainSelectionName then
                'create new intermediate select (used as result for drop-tabledata
                'less values as in original NTS otherwise main selectonName;

                'get link
                Dim tabLinks = New ILink.LinkInfo() {
                        New ILink.LinkInfo With {
                                        .Verbindung = ILink.LinkVerbindung.EinzelToEinzel,
                                        .VonTab = GetSelectionNameCurrent,
                                        .VonTabKey = dbSpalte,
                                        .NachTab = drpInfo.LinkTabName,
                                        .NachTabKey = drpInfo.LinkTabKeyColName}}
                'compare datatype
                If DataGis.Table(tabLinks(0).VonTab).Column(tabLinks(0).VonTabKey).DataTyp = DataGis.Table(tabLinks(0).NachTab).Column(tabLinks(0).NachTabKey).DataTyp Then
                    'temp update mainTable selection for droptable;
                    DataGis.CreateTempTable(GetSelectionNameMain(), "tmpDrop", tabLinks)
                Else
                    'otherDataTyp - cast VonTabKey -> not efficient; 
                    'create new complete selection;
                    'performance problems with big ntable;
                    'PK: N; FK: T
                    DataGis.CreateTempTableFromTable(drpInfo.LinkTabName, "tmpDrop", drpInfo.LinkTabName)
                    hasAlreadyInit = True
                End If


            Else
                'Dropliste soll angezeigt werden!
                'Filter für Dialog beachten; 

                DataGis.CreateTempTableFromTable(drpInfo.LinkTabName, "tmpDrop", drpInfo.LinkTabName)
            End If

            tempRs = DataGis.Table("tmpDrop").GetDataTable()
        Finally
            ' tmpDrop is closed on every path, including when building or reading it fails.
            DataGis.Table("tmpDrop").Close()
        End Try

        'Rückgabe der Werte
        'LinkTabName: Name der internen Tabelle
        'LinkTabKeyFormID: Name der Verknüpfungsspalte (KeySpalte der NachschlageTabelle) (anzuzeigen ist Wert dieserSpalte; Beziehung; nicht anzuzeigenwas meist PK der TAb ist)
        'LinkTabKeyColName: Name der Primärschlüsselspalte der NachschlageTab (kann anz. Wert sein.wenn LinkTabVisibleValue unbelegt ist)
        'LinkTabVisibleValue: Formel für anzuzeigenden Wert;
        '---
        Dim visibleColName As String
        ' A configured visible expression takes precedence. Otherwise the display columns are
        ' joined, e.g. Name and Ort give Name + ' | ' + Ort.
        If drpInfo.LinkTabVisibleValue <> "" Then
            visibleColName = drpInfo.LinkTabVisibleValue
        Else
            If drpInfo.LinkTabColumns.Count > 0 Then
                visibleColName = drpInfo.LinkTabColumns.Select(Function(c) c.Name).ToArray().Join(" + ' | ' + ")
            Else
                visibleColName = drpInfo.LinkTabColumns.First.Name
            End If
        End If

        ' VALUECOL is an expression column, so every name used in visibleColName must be a column
        ' of tempRs, or Add throws.
        Dim valueCol = New DataColumn("VALUECOL", GetType(String), visibleColName) With {.Caption = CynoDor.Resources.Resources.DLG_0259}
        tempRs.Columns.Add(valueCol)

        Return tempRs
    End Function

#End Region

#Region "AddDialoguebox"

    ''' <summary>
    ''' Adds a linked record through a sub-dialog, and the order of steps matters. An open inner
    ''' dialog is saved and cleared first, then the main record is saved in new mode. Only after
    ''' that is the temporary new record created, so a cancelled save leaves no temporary table
    ''' behind.
    ''' </summary>
    Public Sub AddDialogBoxValue(controlInfo As GcfControlInfo) _
      Implements IKarteiBl.AddDialogBoxValue

        ' A positive id means the control belongs to an inner dialog that is already shown. That
        ' dialog is refreshed later instead of a new one being opened.
        Dim innerDialogCtrlId = CInt(GetInnerDialogCtrlId(controlInfo.Id))
        If innerDialogCtrlId > 0 Then
            'save the existing subdialog (the value fits to the outer dialog)
            RaiseEvent SaveInnerDialog(innerDialogCtrlId)
            RaiseEvent CleanUpInnerDialog(innerDialogCtrlId)
        End If

        'selected control muss nur ein Ziel haben!
        'Anzeigendaten sind SQL-View!

        'get link
        Dim ntsId = CInt(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkSelectionId))
        Dim tabLinks = Gcf.LinkBL.GetLinkInfos(ntsId, DlgInfo.Tabelle)
        ' Only the first link returned is used, and it must be one-to-one.
        If tabLinks(0).Verbindung <> ILink.LinkVerbindung.EinzeltoEinzel Then
            Throw New NotSupportedException(controlInfo.DebugInfo & CynoDor.Resources.Resources.ERR_0033)
        End If

        'Anweisung 1.Teil (Prüfung/Speicherung in 'New Mode')
        Dim args As New IKarteiBl.SaveDataEventArgs() With {
          .SenderFunction = IKarteiBl.SenderFunctionEnum.AddNewDialogBoxValue}
        SaveData(True, args)

        If args.Cancel Then
            Return
        End If

        'remark: unter diesem Create/View file wird auch der PK-Value zurückgegeben; kann aber auch NTS-Filter evaluiert werden!
        'DC: NULL wird hier trotzdem berücksichtigt, als Filterwert -> Nc; 
        Dim filter = New List(Of KeyValuePair(Of String, Object)) From {New KeyValuePair(Of String, Object)(tabLinks(0).NachTabKey, GetMainDataTable.Rows(0)(tabLinks(0).VonTabKey))}

        If controlInfo.Filter.IsNotEmpty Then
            filter.AddRange(controlInfo.GetFilterValues())
        End If

        ' The new record is pre-filled with the main row's link value under the target key, DBNull
        ' included, plus any filter values of the control.
        DataGis.CreateTempTableFromNewRecord(tabLinks(0).NachTab, TmpSubdlgSelection, filter.ToArray)

        Dim args2 As IKarteiBl.AddDataEventArgs
        RaiseEvent AddNewDialogBoxValue(controlInfo, TmpSubdlgSelection, args2)
        ' On cancel the temporary record and its table are removed, so nothing of it remains.
        If args2.Cancel Then
            'addvalue was canceld;
            DataGis.Table(TmpSubdlgSelection).DeleteAllRows()
            DataGis.Table(TmpSubdlgSelection).Drop()
            Return
        End If

        'bei Listentabellen darf kein neuer Datensatz erstellt werden; das wird durch die Dropdown-Zuordnungs-Kartei geregelt; abfragen nach : FunctionType;

        'Dialog Box evaluieren; holen von Sub-BL; um auch geoBL abzudecken;
        Dim subKarteiBL = DialogBoxHandler(controlInfo, 0, DialogBoxHandlerType.GetSubKarteiBL, Nothing)
        If subKarteiBL.IsNull Then Return

        'newAddSubObject Action wird übergeben
        'Folgendes passiert: Dropup wird mit Standartdaten aufgefüllt: NList.Drop_Down=true(So kann neue Karteikarte erstellt werden;
        'Existierende Werte werden zur Verknüpfung optiert. ; HInweis: NewAddSubObject kann nur aus einer Property-Eigenschaft heraus aufgerufen werden;

        'CynoDor-Data-BL
        'CreateAddDialogBL
        RaiseEvent NewSubObjectExecute()

        'reload subdlg with NEWMODE - Control
        subKarteiBL.AddNewDialogBoxData = True

        'Anweisung 2. Teil (Löschen von UpdateControls im neuem NEWMODE)
        'Im SubKartei wird eine select-Operation auf die temptab (->mainSelection) ausgeführt! 

        If innerDialogCtrlId > 0 Then
            'add in outer sub;
            RaiseEvent RefreshInnerDialog(innerDialogCtrlId, subKarteiBL)

        Else
            'new top-level-subdlg
            RaiseEvent ShowSubDialog(controlInfo.Id, subKarteiBL)

        End If
        'save applock-status (got it from subdialog)
        AppLockSave = subKarteiBL.AppLockSave

        ' Reloads the current record after the sub-dialog may have changed it, then clears the
        ' new-mode flag on the sub-dialog's business logic.
        FetchRecord(DataPosition)
        subKarteiBL.AddNewDialogBoxData = False

    End Sub


#End Region

#End Region  'Interface

End Class
End Namespace
