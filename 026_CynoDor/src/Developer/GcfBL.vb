' Builds in-memory Gcf dialog definitions: a record-card dialog for one table driven by a settings
' row, and a picker dialog with header fields above one editor control. GetMultiEditorGcf fills
' the dialog properties, finds the link key column through GetLinkID and the link lookup, then
' hands off to AddControlInfos. AddControlInfos sizes each column's control, merges the configured
' memo columns into one multi-line control, lays the controls out top to bottom over as many grid
' columns as needed, and labels them through GetAliasNames. GetGisPickerGcf relies on
' AddHeaderInfosToGcf, which reports through its ByRef argument the row where the editor control
' starts.
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.ADO
Imports CynoDor.Developer.Data.Tables
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace Developer
Public Class GcfBL

    Public Function GetMultiEditorGcf(tableName As String, meDr As DataRow, dataGis As  IGisData, zeilenabstand2 As Integer, linkinfoLookup As Dictionary(Of Integer, ILink.LinkInfo()), linktable As DataTable) As Gcf
        Dim schluessel As String = ""
        Dim aGcf = New Gcf("")
        Dim info = aGcf.GetApplicationInfo
        info.Company = "EVVAZO GmbH"
        info.Name = "MultiEditor Kartei"
        Dim dialog As GcfDialogInfo
        dialog = aGcf.AddDialogInfo
        dialog.Tabelle = tableName

        ' When the settings row gives no heading columns, the first one to three column numbers
        ' are used, limited by the table's column count, e.g. "1,2" for a two-column table.
        Dim infoDialog As String = meDr("Info")
        If String.IsNullOrEmpty(infoDialog) Then
            Dim colcount = dataGis.Table(tableName).Columns.Count
            infoDialog = "1"
            If colcount > 1 Then
                infoDialog &= ",2"
                If colcount > 2 Then infoDialog &= ",3"
            End If
        End If

        dialog.Ueberschrift = dataGis.Table(tableName).GetCleanedColumnList(infoDialog)
        dialog.SpaltenAbstand = 20
        dialog.ZeilenAbstand = 21
        dialog.HauptDialog = True
        dialog.HasReport = False
        dialog.Sizable = True
        dialog.HelpId = 20025
        dialog.MinZoom = GetRecValueL(meDr, "MinZoom")

        'addLinks
        Dim link = GetLinkID(meDr("Bezug"), meDr("Ziel"), linktable)
        ' The lookup must hold this link id, or Item throws KeyNotFoundException; only the last
        ' entry of the link chain decides the key column.
        Dim linkinfo = linkinfoLookup.Item(link)
        ' For one-to-one and many-to-one links the target key column becomes schluessel, which
        ' AddControlInfos marks with Zugriff; for other link types it stays empty and no control
        ' is marked.
        If linkinfo(linkinfo.Length - 1).Verbindung = ILink.LinkVerbindung.OneToOne OrElse linkinfo(linkinfo.Length - 1).Verbindung = ILink.LinkVerbindung.MoreToOne Then
            schluessel = linkinfo(linkinfo.Length - 1).NachTabKey
        End If

        ' Passes the dialog's column spacing of 20 and the caller's zeilenabstand2; both feed the
        ' memo row estimates in AddControlInfos.
        AddControlInfos(aGcf, tableName, dataGis, dialog.Id, meDr, schluessel, dialog.SpaltenAbstand, zeilenabstand2)

        Return aGcf
    End Function

    Friend Function GetLinkID(maptable As String, datatable As String, linktable As DataTable) As Integer
        ' Filters on both start and end table and returns the ID of the first matching row, so at
        ' least one link row must match; the filter stays set on the table's DefaultView after
        ' return.
        Dim linkView = linktable.DefaultView 'es gibt beziehungen aus querys which have the same begin and end table
        Dim strSQL1 As String = "Tab1 = " & HQ(maptable) & " and "
        strSQL1 &= "Tab2 = " & HQ(datatable)
        linkView.RowFilter = strSQL1
        Dim link = GetRecValueI(linkView(0).Row, "ID")
        Return link
    End Function

    Private Sub AddControlInfos(aGcf As Gcf, tableName As String, dataGis As IGisData, dialogId As Integer,
                                multiEditorDatarow As DataRow, schluessel As String, spaltenabstand As Integer, zeilenabstand As Integer)
        Dim memoColNameList As List(Of String)
        Dim memoFunctionString As String = Nothing

        Dim columnList As List(Of String)

        Dim controlNames() As String = Nothing
        Dim controlTyp() As String = Nothing
        Dim rowHeight() As Integer = Nothing
        Dim rows() As Integer = Nothing
        Dim cols() As Integer = Nothing

        Dim numDataRows As Integer

        Dim maxHeight As Double = 0

        Dim alreadyAddedMemoCol As Boolean = False

        Dim aliasList As List(Of String)

        Dim mdbFile As String = dataGis.Table(tableName).FilePath

        ' Drops the last four characters and appends a backslash, e.g. "data.mdb" becomes "data\";
        ' this folder is given to every BrowseFileBox control.
        If mdbFile.IsNotEmpty Then mdbFile = Left(mdbFile, mdbFile.Length - 4) & "\"


        Dim controlsPerColumn As Integer = multiEditorDatarow("Spalten")
        Dim automaticRowHeight As Boolean = multiEditorDatarow("AutoZeilenhöhe")
        Dim widthCol As Integer = multiEditorDatarow("x")
        Dim heightRow As Integer = multiEditorDatarow("y")
        Dim memoColumnList As String = multiEditorDatarow("SpaltenVerbinden")

        memoColumnList = memoColumnList.Trim
        If memoColumnList.Length > 0 Then
            memoColNameList = GetMemoColumnList(tableName, memoColumnList, dataGis)
        Else
            memoColNameList = New List(Of String)
        End If
        columnList = dataGis.Table(tableName).Columns.GetList
        Dim rowCounter As Byte = 0
        ' The order id column is removed here, so it gets no control and no alias.
        If columnList.Contains(SynchronisationsBaseBL.ColumAuftragsId.ToString) Then columnList.Remove(SynchronisationsBaseBL.ColumAuftragsId.ToString)


        'Breiten und Höhen konvertieren
        If widthCol = 0 Then
            ' With no stored width, the width is 60 or three times the longest column name,
            ' whichever is larger; a 25-character name gives 75.
            widthCol = 60
            For Each s In columnList
                widthCol = Math.Max(widthCol, s.Length * 3)
            Next
        End If

        If heightRow = 0 Then heightRow = 120

        ' Both sizes are divided by ten; the Double quotient is rounded back to Integer with
        ' banker's rounding, so 75 becomes 8 and 120 becomes 12.
        widthCol = widthCol / 10
        heightRow = heightRow / 10

        ' Zero would make the column height computed after the loop a division by zero, so it is
        ' treated as one.
        If controlsPerColumn = 0 Then controlsPerColumn = 1

        ' Divisor for the merged memo estimate; it grows with row height and column spacing.
        Dim maxDataRowLines = (heightRow * spaltenabstand) / 7.143

        For Each columnName In columnList

            'Spezialbehandllung für Spalten die verbunden werden
            Dim ignoreColumn As Boolean = False
            Dim colWidth As Integer = 0
            Dim addMemoColumn As Boolean = False

            ' The memo group yields one control, at the position of whichever member comes first
            ' in columnList; its width is the sum of member widths and its column list is the
            ' members joined by commas, while later members are skipped.
            If memoColNameList.Contains(columnName) Then
                If Not alreadyAddedMemoCol Then
                    colWidth = 0
                    memoFunctionString = ""
                    For Each col In memoColNameList
                        colWidth += dataGis.Table(tableName).Column(col).Width
                        If memoFunctionString.Length > 0 Then memoFunctionString &= ","
                        memoFunctionString &= col
                    Next
                    addMemoColumn = True

                    alreadyAddedMemoCol = True
                Else
                    ignoreColumn = True
                End If
            Else
                Try
                    ' For ordinary columns the width is the longest data length; any exception
                    ' gives 0, which later counts as a single row.
                    colWidth = dataGis.Table(tableName).Column(columnName).MaxDataLength
                Catch
                    colWidth = 0
                End Try
            End If

            If Not ignoreColumn Then
                ReDim Preserve controlNames(rowCounter)
                ReDim Preserve controlTyp(rowCounter)
                ReDim Preserve rowHeight(rowCounter)

                Dim rowsRequired = 1

                'Das Memofeld automatisch vergrößern
                If automaticRowHeight Then
                    ' Only memo-typed columns grow; for a merged group the type of the first
                    ' member reached decides.
                    If dataGis.Table(tableName).Column(columnName).DataTyp = IGisData.ITable.IColumn.ColDataType.Memo Then
                        If addMemoColumn Then
                            ' Example: heightRow 12 and spacing 20 give a divisor of about 33.6; a
                            ' combined width of 200 gives (4 + (5.95 + 1) * 8) / 12, about 4.97,
                            ' stored as 5 rows.
                            rowsRequired = (4 + (colWidth / maxDataRowLines + 1) * 8) / 12
                            If rowsRequired < 1 Then rowsRequired = 1
                        Else
                            If colWidth = 0 Then
                                rowsRequired = 1
                            Else
                                Dim fontRowCalculate As Font = ApplicationInfoDev.GetInfo.GetDefaultFont
                                Dim bmp As Bitmap = New Bitmap(1, 1, PixelFormat.Format32bppArgb)
                                Dim dpiX As Single
                                Dim g As Graphics = Graphics.FromImage(bmp)
                                dpiX = g.DpiX
                                Dim colWidthText As String = dataGis.Table(tableName).Column(columnName).GetDataWithLength(colWidth)
                                ' Measures sample text of the column's longest length wrapped at
                                ' (heightRow - 1) * 10 pixels scaled from 96 DPI, divides its
                                ' height by zeilenabstand at the same scale and rounds up, e.g. 50
                                ' pixels over 21 gives 3 rows.
                                rowsRequired = CInt(Math.Ceiling(CInt(g.MeasureString(colWidthText, fontRowCalculate, CInt((heightRow - 1) * 10 * (dpiX / 96))).Height) / (zeilenabstand * (dpiX / 96))))
                                g.Dispose()
                                bmp.Dispose()
                            End If
                        End If
                    End If
                End If
                ' Caps at 255 so CByte cannot overflow; heights and layout positions are byte
                ' sized.
                If rowsRequired > 255 Then rowsRequired = 255

                Dim rowsRequiredByte = CByte(rowsRequired)
                rowHeight(rowCounter) = rowsRequiredByte
                ' Sums the rows of every control; this total sets the height of each layout column
                ' below.
                maxHeight += rowsRequiredByte
                If addMemoColumn Then
                    controlTyp(rowCounter) = "MultiTextBox"
                Else
                    ' Blob columns get an EditBox and every other unmerged type gets a
                    ' BrowseFileBox.
                    Select Case dataGis.Table(tableName).Column(columnName).DataTyp
                        Case IGisData.ITable.IColumn.ColDataType.Blob
                            controlTyp(rowCounter) = "EditBox"
                        Case Else
                            controlTyp(rowCounter) = "BrowseFileBox"
                    End Select
                End If
                controlNames(rowCounter) = columnName
                rowCounter += CByte(1)
            End If

        Next

        'Alias holen
        aliasList = GetAliasNames(tableName, dataGis, columnList, memoColNameList)

        ' Column height is the total rows divided by controlsPerColumn, rounded up, e.g. 5 rows
        ' over 2 gives 3.
        numDataRows = CInt(Math.Ceiling(maxHeight / controlsPerColumn))
        If numDataRows > 255 Then numDataRows = 255
        ReDim cols(rowCounter - 1)
        ReDim rows(rowCounter - 1)

        Dim startX As Integer = 1
        Dim startY As Integer = 1

        ' Controls fill downward; when the next would pass numDataRows, a new column starts at row
        ' 1, shifted right by widthCol + heightRow + 1, e.g. 8 + 12 + 1 = 21, so with single-row
        ' controls and height 3 the fourth and fifth land at column 22, rows 1 and 2.
        For i = 0 To rowCounter - 1
            If (startY - 1 + rowHeight(i)) > numDataRows Then
                startY = 1
                startX += (widthCol + heightRow + 1)
                If startX > 255 Then startX = 255
            End If
            rows(i) = startY
            cols(i) = startX
            startY += rowHeight(i)
        Next

        For i = 0 To rowCounter - 1

            Dim aGcfControlInfo = aGcf.AddControlInfo(dialogId)
            ' Uses the alias when present and falls back to the column name, which covers the
            ' empty list returned when MetaColumn cannot be opened.
            aGcfControlInfo.Text1 = If(i < aliasList.Count, aliasList(i), controlNames(i))
            aGcfControlInfo.DbSpalte = controlNames(i)
            ' Zugriff is set only on the control bound to the link key column.
            If controlNames(i).Trim.IsEqual(schluessel.Trim, True) Then aGcfControlInfo.Zugriff = True
            ' Breite1 takes the width and Breite the height value; both must fit in a byte.
            aGcfControlInfo.Breite1 = CByte(widthCol)
            aGcfControlInfo.Breite = CByte(heightRow)
            aGcfControlInfo.Hoehe = rowHeight(i)
            aGcfControlInfo.Spalte = cols(i)
            aGcfControlInfo.Zeile = rows(i)
            aGcfControlInfo.Typ = controlTyp(i)

            ' Double columns get a format from width and decimals: width 10 with 2 decimals gives
            ' "{7.2}", leaving one character for the point.
            If dataGis.Table(tableName).Column(aGcfControlInfo.DbSpalte).DataTyp = IGisData.ITable.IColumn.ColDataType.Double Then
                Dim decPl As Integer = dataGis.Table(tableName).Column(aGcfControlInfo.DbSpalte).DecPlaces
                Dim beforePoint As Integer = dataGis.Table(tableName).Column(aGcfControlInfo.DbSpalte).Width - decPl - 1
                aGcfControlInfo.Format = "{" & beforePoint & "." & decPl & "}"
            End If

            ' File boxes receive the derived folder; the merged memo control receives the comma
            ' list of its member columns.
            If aGcfControlInfo.Typ = "BrowseFileBox" Then
                aGcfControlInfo.Funktion = IGcfControlInfo.ItemNameEnum.Format.ToString & "=" & mdbFile
            ElseIf aGcfControlInfo.Typ = "MultiTextBox" Then
                aGcfControlInfo.Funktion = IGcfControlInfo.ItemNameEnum.Columnlist.ToString & "=" & memoFunctionString
            End If


        Next i

    End Sub

    Private Function GetAliasNames(tableName As String, dataGis As  IGisData, columnList As List(Of String), memoColNameList As List(Of String)) As List(Of String)
        Dim addCol As Boolean
        Dim memoAdded As Boolean
        Dim aliasList = New List(Of String)
        ' If MetaColumn cannot be opened, the list stays empty.
        If dataGis.Table("MetaColumn").Open Then
            Dim dataTab = dataGis.Table("MetaColumn").GetDataTable()
            For Each c In columnList
                addCol = True
                ' Same one-entry-per-memo-group rule as AddControlInfos, keeping indexes aligned.
                If memoColNameList.Contains(c) Then
                    addCol = False
                    If Not memoAdded Then
                        memoAdded = True
                        addCol = True
                    End If
                End If
                If addCol Then
                    Dim dataView = dataTab.DefaultView
                    ' Single quotes are doubled so names with apostrophes keep the filter valid;
                    ' only rows with Key "Alias" match.
                    dataView.RowFilter = String.Format("Table = '{0}' AND Column = '{1}' AND Key = '{2}'", If(tableName, String.Empty).Replace("'", "''"), c.Replace("'", "''"), "Alias")
                    If dataView.Count > 0 Then
                        aliasList.Add(dataView(0)("Value").ToString)
                    Else
                        aliasList.Add(c)
                    End If
                End If
            Next
        End If
        Return aliasList
    End Function

    Private Function GetMemoColumnList(ByVal table As String, ByVal colNrList As String, dataGis As IGisData) As List(Of String)
        Dim memoColList As New List(Of String)
        ' The list holds 1-based column numbers separated by commas, e.g. "2,5" selects columns at
        ' index 1 and 4; a non-numeric entry makes Integer.Parse throw FormatException.
        Dim columns() As String = colNrList.Split(",")

        For Each col In columns
            Dim colNr = Integer.Parse(col)
            Dim colName = dataGis.Table(table).Column(colNr - 1).Name
            memoColList.Add(colName)
        Next

        Return memoColList
    End Function

    Friend Function GetGisPickerGcf(tableName As String, minZoom As Long, colList As String, pickerType As MultiEditorGisPickerBL.GisPickerType, dataTable As String, headerColumns As List(Of GcfDialogInfo.Column)) As Gcf
        Dim aGcf = New Gcf("")
        Dim info = aGcf.GetApplicationInfo
        info.Company = "EVVAZO GmbH"
        info.Name = "MultiEditor Auswahl"
        info.HelpFile = "CynoDor_Project_HelpConfig.xml"
        Dim dialog As GcfDialogInfo
        dialog = aGcf.AddDialogInfo
        dialog.Tabelle = tableName
        dialog.Id = 1
        dialog.Ueberschrift = colList
        dialog.HauptDialog = True
        dialog.SpaltenAbstand = 30
        dialog.ZeilenAbstand = 22
        dialog.HauptDialog = True
        dialog.HasReport = False
        dialog.Sizable = True
        dialog.UeberschriftImmer = True
        dialog.NurLesen = False
        dialog.Deletable = False
        dialog.HelpId = 20025
        dialog.MinZoom = minZoom

        ' Starts at 1 and comes back as the first free row, where the editor control is placed.
        Dim rowsForHeader As Byte = 1
        AddHeaderInfosToGcf(aGcf, rowsForHeader, headerColumns)
        Dim aGcfControlInfo = aGcf.AddControlInfo(1)
        aGcfControlInfo.Typ = "MultiEditorBox"
        aGcfControlInfo.DialogId = 1
        aGcfControlInfo.Breite = 24
        aGcfControlInfo.Hoehe = 7
        aGcfControlInfo.Zeile = rowsForHeader
        aGcfControlInfo.Spalte = 1
        Dim functionText As String = String.Empty
        ' Only AutoMenue pickers pass the list table, prefixed with a "; " separator; other picker
        ' types get an empty Funktion.
        If pickerType = MultiEditorGisPickerBL.GisPickerType.AutoMenue Then
            functionText &= "; " & IGcfControlInfo.ItemNameEnum.ListTable.ToString & "=" & dataTable
        End If
        aGcfControlInfo.Funktion = functionText

        Return aGcf
    End Function

    Private Sub AddHeaderInfosToGcf(aGcf As Gcf, ByRef rowsForHeader As Byte, headerColumns As List(Of GcfDialogInfo.Column))
        ' Header fields alternate between grid columns 1 and 14; the row advances only after the
        ' right-hand field of a pair.
        Dim rows() As Byte = {0, 1}
        Dim cols() As Byte = {1, 14}

        Dim colCounter As Integer = 0
        For Each column In headerColumns

            With aGcf.AddControlInfo(1)
                .Typ = "BrowseFileBox"
                .DialogId = 1
                .Zeile = rowsForHeader
                .Spalte = cols(colCounter)
                .DbSpalte = column.Name
                .Hoehe = 1
                .Text1 = column.Alias
                .Breite = 7
                .Breite1 = 4
                .Breite2 = 0
            End With

            ' With three headers the fields sit at rows 1, 1 and 2.
            rowsForHeader += rows(colCounter)
            colCounter = (colCounter + 1) Mod 2
        Next
        ' Moves past an unpaired last field, so three headers give row 3, two give 2 and none
        ' leave 1.
        rowsForHeader += rows(colCounter)

    End Sub

End Class
End Namespace
