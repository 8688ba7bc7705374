' Builds in-memory GCF dialog definitions for two editor forms: a record card laid out from a
' table's columns, and a selection dialog with header fields above one multi-editor box. For the
' card, GetMultiEditorGcf reads settings from a configuration row and finds the link key through
' GetLinkId and the link lookup. It then hands off to AddControlInfos, which sizes, types and
' places one control per column. GetMemoColumnList and GetAliasNames feed AddControlInfos the
' merged memo columns and the label texts. The picker path runs GetGisPickerGcf, which calls
' AddHeaderInfosToGcf first so it knows the first free row for its main control.
Option Explicit On
Option Strict On

Imports System.Drawing.Imaging
Imports LinkInfo = CynoDor.Contracts.Data.Tables.ILink.LinkInfo
Imports LinkVerbindung = CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung
Imports ItemNameEnum = CynoDor.Contracts.Developer.IGcfControlInfo.ItemNameEnum
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Project.ManagementData.Config

Public Class GcfBL
    ''' <summary>
    ''' When the Info field of meDr is empty, the header uses up to the first three column numbers,
    ''' depending on how many columns the table has: a five-column table gets "1,2,3" and a
    ''' two-column table gets "1,2". The returned Gcf holds a single main dialog whose controls come
    ''' from AddControlInfos.
    ''' </summary>
    Public Function GetMultiEditorGcf(ByVal tableName As String, ByVal meDr As DataRow, ByVal dataGis As IGisData, ByVal zeilenabstand2 As Integer, ByVal linkinfoLookup As Dictionary(Of Integer, LinkInfo()), ByVal linktable As DataTable) As Gcf
        Dim schluessel As String = ""
        ' MultiEditor Defaults
        Dim meGcf As New Gcf("")
        Dim appInfo As GcfApplicationInfo = meGcf.GetApplicationInfo
        appInfo.Company = "Contoso Software"
        appInfo.Name = "MultiEditor Kartei"

        Dim zeilenabstand As Integer = zeilenabstand2

        Dim mainDlg As GcfDialogInfo = meGcf.AddDialogInfo
        mainDlg.Tabelle = tableName
        Dim spaltenOderHeader As String = CStr(meDr("Info"))
        If String.IsNullOrEmpty(spaltenOderHeader) Then
            Dim count = dataGis.Table(tableName).Columns.Count
            spaltenOderHeader = "1"
            If count > 1 Then
                spaltenOderHeader += ",2"
                If count > 2 Then
                    spaltenOderHeader += ",3"
                End If
            End If
        End If
        mainDlg.Ueberschrift = dataGis.Table(tableName).GetCleanedColumnList(spaltenOderHeader)
        mainDlg.SpaltenAbstand = 20
        mainDlg.ZeilenAbstand = 21
        mainDlg.HauptDialog = True
        mainDlg.HasReport = False
        mainDlg.Sizable = True
        mainDlg.HelpID = 20025
        mainDlg.MinZoom = GetRecValueL(meDr, "MinZoom")

        Dim linkid As Integer = GetLinkId(CType(meDr("Bezug"), String), CStr(meDr("Ziel")), linktable)
        ' The lookup must contain the id found in linktable. Only the last LinkInfo in the chain
        ' is checked. Its NachTabKey becomes the key column only for 0..n and 1..n links, and
        ' AddControlInfos marks that column with Zugriff; any other link type leaves the key
        ' empty.
        Dim linkInfoForCurrentTable As LinkInfo() = linkinfoLookup(linkid)

        ' vom Link holen!!! weil der immer stimmt (siehe Multibezug)!!!!
        If linkInfoForCurrentTable(linkInfoForCurrentTable.Length - 1).Verbindung = LinkVerbindung.eTab_0_n OrElse linkInfoForCurrentTable(linkInfoForCurrentTable.Length - 1).Verbindung = LinkVerbindung.eTab_1_n Then
            schluessel = linkInfoForCurrentTable(linkInfoForCurrentTable.Length - 1).NachTabKey
        End If
        ' The fixed 20 passed here becomes spaltenabstand, which feeds the character-height
        ' divisor used for sizing merged memo boxes.
        AddControlInfos(meGcf, tableName, dataGis, CInt(mainDlg.ID), meDr, schluessel, 20, zeilenabstand)

        Return meGcf
    End Function

    ''' <summary>
    ''' Finds the row in linktable whose Tab1 and Tab2 match the two names, with each name passed
    ''' through HQ. It returns the ID of the first matching row. The filter is set on the table's
    ''' default view.
    ''' </summary>
    Friend Function GetLinkId(ByVal maptable As String, ByVal datatable As String, ByVal linktable As DataTable) As Integer
        Dim dv As DataView = linktable.DefaultView
        Dim rowFilter As String = "Tab1 = " & ADO.Tools.HQ(maptable) & " and "
        rowFilter &= "Tab2 = " & ADO.Tools.HQ(datatable)
        dv.RowFilter = rowFilter
        Return GetRecValueI(dv.Item(0).Row, "ID")
    End Function

    ''' <summary>
    ''' Collects one entry per kept column in three parallel arrays: name, control type and height
    ''' in rows. It stacks those entries top to bottom into columns of at most ceiling(total height
    ''' / Spalten) rows, then writes one GcfControlInfo per entry into the dialog.
    ''' </summary>
    Private Sub AddControlInfos(ByVal aGcf As Gcf, ByVal tableName As String, ByVal dataGis As IGisData, ByVal dialogId As Integer, ByVal multiEditorDatarow As DataRow, ByVal schluessel As String, ByVal spaltenabstand As Integer, ByVal zeilenabstand As Integer)
        Dim zeilenhoehe() As Integer = Nothing
        Dim sNamen() As String = Nothing
        Dim sTypen() As String = Nothing
        Dim veranschlagteHoehe As Double = 0
        Dim memoColList As List(Of String)
        Dim memoColName As String = Nothing
        Dim mulTbxDone As Boolean = False

        Dim directory As String = dataGis.Table(tableName).FilePath
        If directory.IsNotEmpty Then
            ' Drops the last four characters of the table file path, the extension in a ".tab"
            ' name, and appends a backslash. BrowseFileBox controls receive the result as their
            ' PFAD folder.
            directory = Left(directory, directory.Length - 4) & "\"
        End If
        Dim spalten As Integer = CInt(multiEditorDatarow("Spalten"))
        Dim autoZeilenhoehe As Boolean = CBool(multiEditorDatarow("AutoZeilenhöhe"))
        ' Field x feeds the label width and field y feeds the field width.
        Dim zeilenhoehePoint As Integer = CInt(multiEditorDatarow("x"))
        Dim spaltenbreitePoint As Integer = CInt(multiEditorDatarow("y"))

        ' Memocolumns suchen und verbinden der Zeilen
        Dim columnList As String = CStr(multiEditorDatarow("SpaltenVerbinden"))
        columnList = columnList.Trim
        If columnList.Length > 0 Then
            memoColList = GetMemoColumnList(tableName, columnList, dataGis)
        Else
            ' falls panne!!!
            memoColList = New List(Of String)
        End If
        Dim colList As List(Of String) = dataGis.Table(tableName).Columns.GetList
        Dim currentDatarowIndex As Byte = 0
        Dim charHoehePoint As Double
        Dim aliasNames As List(Of String)
        Dim bearbCols As Integer

        ' wenn defaultwerte zugewiesen werden müssen
        If zeilenhoehePoint = 0 Then
            ' With no stored label width, it becomes three units per character of the longest
            ' column name, and at least 60. A 30-character name gives 90, which becomes 9 after
            ' the division by 10 below.
            zeilenhoehePoint = 60
            For Each col As String In colList
                zeilenhoehePoint = Math.Max(zeilenhoehePoint, col.Length * 3)
            Next
        End If
        If spaltenbreitePoint = 0 Then
            spaltenbreitePoint = 120
        End If

        ' Umrechnung Pixel auf mm
        zeilenhoehePoint = CInt(zeilenhoehePoint / 10)
        ' CInt rounds to even on halves, so a default of 120 gives 12 and 75 gives 8.
        spaltenbreitePoint = CInt(spaltenbreitePoint / 10)

        If spalten = 0 Then
            spalten = 1
        End If
        ' With the default width 12 and the spacing 20 this is 240 / 7.143, about 33.6. The merged
        ' memo box divides its total width by this value to estimate how many lines it needs.
        charHoehePoint = (spaltenbreitePoint * spaltenabstand) / 7.143
        ' Builds the entries in table column order. GetAliasNames walks the same list with the
        ' same memo-skipping rule, so label index idx matches name index idx.
        For Each ColName As String In colList
            Dim ueberspringen As Boolean = False
            Dim mulTbxBreite As Integer = 0
            Dim mulBreiteDefault As Boolean = False
            ' soll MUL benutzt werden?
            If memoColList.Contains(ColName) Then
                ' MUL schon am Anfang MUL überspringen
                If Not mulTbxDone Then
                    ' The first memo column met in table order stands for the whole group. Its
                    ' width is the sum of all memo column widths, and the MUL list keeps the order
                    ' given in SpaltenVerbinden. Later memo columns are skipped entirely.
                    mulTbxBreite = 0
                    memoColName = ""
                    For Each mulCol As String In memoColList
                        mulTbxBreite += dataGis.Table(tableName).Column(mulCol).Width
                        If memoColName.Length > 0 Then
                            memoColName &= ","
                        End If
                        memoColName &= mulCol
                    Next
                    mulBreiteDefault = True
                    mulTbxDone = True
                Else
                    ' überspringen
                    ueberspringen = True
                End If
            Else
                Try
                    ' A column whose MaxDataLength cannot be read counts as width 0, which later
                    ' forces a height of one row.
                    mulTbxBreite = dataGis.Table(tableName).Column(ColName).MaxDataLength
                Catch
                    mulTbxBreite = 0
                End Try
            End If
            If Not ueberspringen Then
                'erhoehe Array
                ReDim Preserve sNamen(currentDatarowIndex), sTypen(currentDatarowIndex), zeilenhoehe(currentDatarowIndex)
                Dim bearbeitungsreihen As Integer = 1
                ' Heights above one row are computed only when automatic row height is on and the
                ' current column is multi-line. For a merged group, the type checked is that of
                ' its first column.
                If autoZeilenhoehe AndAlso dataGis.Table(tableName).Column(ColName).DataTyp = IGisData.ITable.IColumn.ColDataType.eMultiLine Then
                    If mulBreiteDefault Then
                        ' Example: width 100 and divisor 33.6 give (4 + (2.98 + 1) * 8) / 12 =
                        ' 2.98, which rounds to 3 rows.
                        bearbeitungsreihen = CInt((4 + (mulTbxBreite / charHoehePoint + 1) * 8) / 12)
                        If bearbeitungsreihen < 1 Then
                            bearbeitungsreihen = 1
                        End If
                    Else
                        ' kein MultiLine
                        If mulTbxBreite = 0 Then
                            bearbeitungsreihen = 1
                        Else
                            Dim gcfFont As Font = System.Drawing.SystemFonts.DialogFont
                            Dim gcfBitmap As Bitmap = New Bitmap(1, 1, PixelFormat.Format32bppArgb)
                            Dim gcfGraphics As Graphics = Graphics.FromImage(gcfBitmap)
                            Dim sampleData As String = dataGis.Table(tableName).Column(ColName).GetDataWithLength(mulTbxBreite)

                            ' Measures sample text of the column's maximum length with the dialog
                            ' font, wrapped to (field width - 1) * 10 pixels scaled by DPI, then
                            ' divides by the scaled line spacing and rounds up. At 96 DPI a width
                            ' of 12 gives 110 pixels, and a 60-pixel text height with spacing 21
                            ' gives 3 rows.
                            bearbeitungsreihen = CInt(Math.Ceiling(CInt((gcfGraphics.MeasureString(sampleData, gcfFont, CInt((((spaltenbreitePoint - 1) * 10) * (gcfGraphics.DpiX / 96))))).Height) / (zeilenabstand * (gcfGraphics.DpiX / 96))))
                            gcfGraphics.Dispose()
                            gcfBitmap.Dispose()
                            gcfFont.Dispose()
                        End If
                    End If
                End If
                ' Heights are later stored through CByte, so they are capped at 255.
                If bearbeitungsreihen > 255 Then
                    bearbeitungsreihen = 255
                End If
                bearbCols = bearbeitungsreihen
                zeilenhoehe(currentDatarowIndex) = bearbCols
                veranschlagteHoehe += bearbCols
                If mulBreiteDefault Then
                    ' Merged memo groups become MultiTextBox and eChar columns become EditBox.
                    ' Every other data type, decimals included, becomes BrowseFileBox.
                    sTypen(currentDatarowIndex) = "MultiTextBox"
                Else
                    Select Case dataGis.Table(tableName).Column(ColName).DataTyp
                        Case IGisData.ITable.IColumn.ColDataType.eChar
                            sTypen(currentDatarowIndex) = "EditBox"
                        Case Else
                            sTypen(currentDatarowIndex) = "BrowseFileBox"
                    End Select
                End If
                sNamen(currentDatarowIndex) = ColName
                currentDatarowIndex += CByte(1)
            End If
        Next

        ' Bezeichner suchen
        aliasNames = GetAliasNames(tableName, dataGis, colList, memoColList)

        ' Spalten is the number of columns the fields should spread over, so this is the row
        ' budget per column. It is capped at 255 for the Byte fields.
        Dim maxHeightByCols As Integer = CInt(Math.Ceiling(veranschlagteHoehe / spalten))
        If maxHeightByCols > 255 Then
            maxHeightByCols = 255
        End If

        ' Arrays bilden
        Dim row() As Integer = New Integer(currentDatarowIndex - 1) {}
        ' Despite the names, column() holds each control's vertical position and row() its
        ' horizontal offset. They are written to Zeile and Spalte respectively.
        Dim column() As Integer = New Integer(currentDatarowIndex - 1) {}
        Dim currentRow As Integer = 1
        Dim currentCol As Integer = 1

        ' Doppelplatz bei MUL beachten
        For idx As Integer = 0 To currentDatarowIndex - 1
            ' When the next control would exceed the row budget, a new column starts at the top.
            ' Example: four one-row fields with Spalten 2 give a budget of 2. The first two sit at
            ' positions 1 and 2 at offset 1; the third wraps to offset 1 + 9 + 12 + 1 = 23,
            ' position 1.
            If currentCol - 1 + zeilenhoehe(idx) > maxHeightByCols Then
                currentCol = 1
                ' A new column moves right by label width plus field width plus one.
                currentRow += zeilenhoehePoint + spaltenbreitePoint + 1
                If currentRow > 255 Then
                    currentRow = 255
                End If
            End If
            column(idx) = currentCol
            row(idx) = currentRow
            currentCol += zeilenhoehe(idx)
        Next

        ' und im GCF ablegen
        '---------------------------------------------------------------------------------------------------------
        For idx As Integer = 0 To currentDatarowIndex - 1
            Dim info As GcfControlInfo = aGcf.AddControlInfo(dialogId)
            ' When gmMetaColumn is not open the alias list is empty, and the label falls back to
            ' the column name.
            info.Text1 = If(idx < aliasNames.Count, aliasNames(idx), sNamen(idx))
            info.DbSpalte = sNamen(idx)
            ' The comparison is trimmed. The key column found from the link gets Zugriff set.
            If sNamen(idx).Trim().IsEqual(schluessel.Trim, True) Then
                info.Zugriff = True
            End If
            info.Breite1 = CByte(zeilenhoehePoint)
            info.Breite = CByte(spaltenbreitePoint)
            info.Hoehe = CByte(zeilenhoehe(idx))
            info.Spalte = CByte(row(idx))
            info.Zeile = CByte(column(idx))
            info.Typ = sTypen(idx)
            ' Nummernformat
            If dataGis.Table(tableName).Column(info.DbSpalte).DataTyp = IGisData.ITable.IColumn.ColDataType.eDecimal Then
                Dim dp As Integer = dataGis.Table(tableName).Column(info.DbSpalte).DecPlaces
                Dim bo As Integer = dataGis.Table(tableName).Column(info.DbSpalte).Width - dp - 1
                ' The format keeps Width - DecPlaces - 1 digits before the point: width 10 with 2
                ' decimals gives "{7.2}".
                info.Format = "{" & bo & "." & dp & "}"
            End If

            If info.Typ = "BrowseFileBox" Then
                info.Funktion = ItemNameEnum.PFAD.ToString & "=" & directory
            ElseIf info.Typ = "MultiTextBox" Then
                ' The MUL value lists every merged column, for example "MUL=Bem1,Bem2".
                info.Funktion = ItemNameEnum.MUL.ToString & "=" & memoColName
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns one label per entry produced by AddControlInfos. It collapses memo columns to the
    ''' first one found and uses the gmMetaColumn row whose Key is Alias, or else the column name.
    ''' It returns an empty list when gmMetaColumn is not open.
    ''' </summary>
    Private Function GetAliasNames(ByVal tableName As String, ByVal dataGis As IGisData, ByVal columnList As List(Of String), ByVal memoColNameList As List(Of String)) As List(Of String)
        Dim aliasNames As New List(Of String)
        Dim memo As Boolean
        Dim memoCol As Boolean

        If dataGis.Table("gmMetaColumn").Open Then
            Dim aliasTable As DataTable = dataGis.Table("gmMetaColumn").GetDataTable
            For Each colname As String In columnList
                memo = True
                ' soll das MUL benutzt werden?
                If memoColNameList.Contains(colname) Then
                    memo = False
                    ' memoCol starts False, so only the first memo column in the list gets a label
                    ' entry.
                    If Not memoCol Then
                        memoCol = True
                        memo = True
                    End If
                End If
                If memo Then
                    Dim dv As DataView = aliasTable.DefaultView
                    ' Single quotes in table and column names are doubled so they cannot end the
                    ' quoted literal in the DataView filter expression.
                    dv.RowFilter = String.Format("{0} = '{1}' AND {2} = '{3}' AND {4} = '{5}'", "TableName", If(tableName, "").Replace("'", "''"), "ColumnName", If(colname, "").Replace("'", "''"), "Key", "Alias")
                    If dv.Count > 0 Then
                        aliasNames.Add(dv.Item(0).Item("Value").ToString)
                    Else
                        aliasNames.Add(colname)
                    End If
                End If
            Next
        End If
        Return aliasNames
    End Function

    ''' <summary>
    ''' colNrList holds 1-based column numbers separated by commas, so "2,5" returns the names of
    ''' the columns at indexes 1 and 4. Integer.Parse accepts surrounding spaces but throws on
    ''' anything non-numeric.
    ''' </summary>
    Private Function GetMemoColumnList(ByVal table As String, ByVal colNrList As String, ByVal dataGis As IGisData) As List(Of String)
        Dim memoList As New List(Of String)
        Dim arr() As String = colNrList.Split(","c)

        For Each colnrStr As String In arr
            Dim colNr As Integer = Integer.Parse(colnrStr)
            Dim colname As String = dataGis.Table(table).Column(colNr - 1).Name
            memoList.Add(colname)
        Next
        Return memoList
    End Function

#Region "GisPickerGCF"
    ''' <summary>
    ''' Every control is tied to dialog ID 1, which is set explicitly here. The multi-editor box is
    ''' placed below the header fields. Only the AutoMenue picker type gets the PICKERTABELLE entry
    ''' pointing at dataTable; other types leave Funktion empty.
    ''' </summary>
    Friend Function GetGisPickerGcf(ByVal tableName As String, ByVal minZoom As Long, ByVal colList As String,
                                    ByVal pickerType As MultiEditorGisPickerBL.GisPickerType, ByVal dataTable As String,
                                    ByVal headerColumns As List(Of GcfDialogInfo.Column)) As Gcf

        Dim myGCF As New Gcf("")
        Dim appInfo As GcfApplicationInfo = myGCF.GetApplicationInfo()
        appInfo.Company = "Contoso Software"
        appInfo.Name = "MultiEditor Auswahl"
        appInfo.HelpFile = "CynoDor_Project_HelpConfig.xml"

        Dim mainDlg As GcfDialogInfo = myGCF.AddDialogInfo
        mainDlg.Tabelle = tableName
        mainDlg.ID = 1
        mainDlg.Ueberschrift = colList
        mainDlg.HauptDialog = True
        mainDlg.SpaltenAbstand = 30
        mainDlg.ZeilenAbstand = 22
        mainDlg.HauptDialog = True
        mainDlg.HasReport = False
        mainDlg.Sizable = True
        mainDlg.UeberschriftImmer = True
        mainDlg.NurLesen = False
        mainDlg.Deletable = False
        mainDlg.HelpID = 20025
        mainDlg.MinZoom = minZoom

        ' Passed ByRef, so after the call it holds the first row below the header fields.
        Dim dialogRows As Byte = 1
        AddHeaderInfosToGcf(myGCF, dialogRows, headerColumns)

        Dim contrInfo As GcfControlInfo = myGCF.AddControlInfo(1)
        contrInfo.Typ = "MultiEditorBox"
        contrInfo.DialogId = 1
        contrInfo.Breite = 24
        contrInfo.Hoehe = 7
        contrInfo.Zeile = dialogRows
        contrInfo.Spalte = 1

        Dim sFunktion As String = String.Empty
        If pickerType = MultiEditorGisPickerBL.GisPickerType.AutoMenue Then
            sFunktion &= "; " & ItemNameEnum.PICKERTABELLE.ToString & "=" & dataTable
        End If

        contrInfo.Funktion = sFunktion
        Return myGCF
    End Function

    ''' <summary>
    ''' Places header fields in pairs, left at column 1 and right at column 14. The row advances
    ''' only after a right-hand field, and the final step moves past a half-filled row. Starting at
    ''' row 1, three headers occupy rows 1, 1 and 2 and the function returns 3; two headers return 2
    ''' and none returns 1.
    ''' </summary>
    Private Sub AddHeaderInfosToGcf(ByVal aGcf As Gcf, ByRef rowsForHeader As Byte, ByVal headerColumns As List(Of GcfDialogInfo.Column))
        Dim rowIncrement() As Byte = {0, 1}
        Dim colNr() As Byte = {1, 14}
        Dim ii As Integer = 0

        ' START HEADER erstellen Alt!!!!
        '---------------------------------------------------------------------------------------------------------
        For Each col In headerColumns
            Dim controlInfo As GcfControlInfo = aGcf.AddControlInfo(1)

            With controlInfo
                .Typ = "BrowseFileBox"
                .DialogId = 1
                .Zeile = rowsForHeader
                .Spalte = colNr(ii)
                .DbSpalte = col.Name
                .Hoehe = 1
                .Text1 = col.Alias
                .Breite = 7
                .Breite1 = 4
                .Breite2 = 0
            End With

            rowsForHeader += rowIncrement(ii)
            ii = (ii + 1) Mod 2
        Next

        ' ii is 1 only when the last row holds a single field, so the increment here is 1 exactly
        ' in that case.
        rowsForHeader += rowIncrement(ii)
        '---------------------------------------------------------------------------------------------------------
        ' ENDE HEADER erstellen
    End Sub


#End Region

End Class
