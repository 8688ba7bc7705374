' Restyles the line and fill of an edited map object using rows from a MapInfo style table. A row
' is used when its edit layer, edit column and style name match the object's new auto-style value.
' The constructor gets the MapInfo data from the GIS and, when a style file is given, requires
' that file's table to be open. SetAutoStyle finds the new value either from the selection table's
' first row or from the changed rows of a DataTable through GetNewStyleValue. It then collects the
' matching style rows in a temporary table and passes them to ApplyAutoStyle, which rewrites the
' object through MapBasic commands and copies group, symbol and remark values into the selection
' data.
Imports CynoDor.Developer
Imports CynoDor.Contracts.Gis.IGis
Imports CynoDor.Gis.MapInfo

Namespace Global.CynoDor.Objektgestaltung
    ''' <summary>
    ''' Geschäftslogik für Objektgestaltungsschnittstelle
    ''' </summary>
    Friend Class ObjektgestaltungBL

        ''' <summary>Daten und Metadaten</summary>
        Private ReadOnly _miDataGis As CynoDor.Gis.MapInfo.Data

        ''' <summary>Added for Compatibility with older LKMS</summary>
        Private ReadOnly _useOldObjektgestalung As Boolean

        ''' <summary>Name der Stildatei zur Objektgestaltung</summary>
        ''' <remarks>Name der .TAB Datei</remarks>
        Friend ReadOnly Property StyleFile As String

        ''' <summary>Stildatei ohne Dateierweiterung</summary>
        Friend ReadOnly Property StyleTable As String
            Get
                ' Drops folder and extension so the .TAB file name can serve as a MapInfo table
                ' name, e.g. "C:\Styles\Gestaltung.TAB" gives "Gestaltung".
                Return IO.Path.GetFileNameWithoutExtension(StyleFile)
            End Get
        End Property

        ''' <summary>
        ''' Geschäftslogik für Objektgestaltung
        ''' </summary>
        ''' <param name="styleFile">Name der Stildatei zur Objektgestaltung</param>
        ''' <param name="gis">GIS</param>
        Friend Sub New(ByVal styleFile As String, ByVal gis As Contracts.Gis.IGisData)
            ' Only a pure MapInfo source or a mixed source supplies MapInfo data; any other GIS
            ' type leaves the field Nothing and is rejected just below.
            Select Case gis.GisType
                Case Contracts.Gis.IGis.GisType.MapInfo
                    _miDataGis = TryCast(gis, CynoDor.Gis.MapInfo.Data)
                Case Contracts.Gis.IGis.GisType.Mix
                    _miDataGis = TryCast(gis, CynoDor.Gis.Mix.Data).MiDataGis
            End Select
            ' Failing here with a warning lets every later method rely on _miDataGis being set.
            If _miDataGis.IsNull Then

                Throw New CynoDor.Shared.Error.WarningException("Die Objektgestaltung benötigt ein MapInfo.")
            End If

            'Init Values
            _StyleFile = styleFile

            ' A non-empty style file sends SetAutoStyle down the style-table path and enables
            ' ApplyAutoStyle; an empty one selects the other branch.
            _useOldObjektgestalung = styleFile.IsNotEmpty

            ' The style table must already be open, because SetAutoStyle queries it by this name
            ' through CreateTempTable.
            If _useOldObjektgestalung AndAlso Not _miDataGis.Table(StyleTable).Open Then
                Throw New Exception(String.Format(Resources.Resources.DLG_0222, StyleTable))
            End If
        End Sub

        ''' <summary>
        ''' Ruft für ein editiertes Objekt in allen Tabellen die Routine zur AutoGestaltung
        ''' </summary>
        ''' <param name="columnAutoStyle">AutoStyle</param>
        ''' <param name="selTableName">Selektionstabelle</param>
        ''' <param name="mainTableName">Haupttabelle</param>
        Friend Sub SetAutoStyle(
            ByVal columnAutoStyle As String, ByVal selTableName As String, ByVal mainTableName As String)

            ' With no DataTable, the other overload reads the value from the selection table's
            ' first row and saves the selection back itself.
            SetAutoStyle(columnAutoStyle, selTableName, mainTableName, Nothing)
        End Sub

        ''' <summary>
        ''' Ruft für ein editiertes Objekt in allen Tabellen die Routine zur AutoGestaltung
        ''' </summary>
        ''' <param name="columnAutoStyle">AutoStyle</param>
        ''' <param name="selTableName">Selektionstabelle</param>
        ''' <param name="mainTableName">Haupttabelle</param>
        Friend Sub SetAutoStyle(
            ByVal columnAutoStyle As String, ByVal selTableName As String, ByVal mainTableName As String,
            ByVal dt As DataTable)

            ' Without an auto-style column there is nothing to match style rows against.
            If columnAutoStyle.IsEmpty Then Return

            Dim columnAutoStyleValue As String
            Dim dataTableIsDefault As Boolean = False

            ' Without a DataTable the value comes from row 0 of the selection table, and
            ' dataTableIsDefault marks that this method loaded the data and must save it; with a
            ' caller's DataTable only a changed value counts.
            If dt.IsNull Then
                columnAutoStyleValue = CStr(_miDataGis.Table(selTableName).GetRawValue(columnAutoStyle, 0))
                dataTableIsDefault = True
            Else
                columnAutoStyleValue = GetNewStyleValue(dt, columnAutoStyle)
            End If

            'Kein Eintrag geändert 
            If columnAutoStyleValue.IsNull Then Return
            If Not _useOldObjektgestalung Then
                'liest die Stildatei für alle Objekte aus
                Try
                    'In Temp Tab schreiben um Stildatensätze abzufragen
                    If Not StringExtensions.IsEqual(selTableName, mainTableName, True) Then
                        _miDataGis.MiDo($"SELECT * FROM {selTableName} INTO {"tmpSelection"}")
                    Else
                        _miDataGis.MiDo($"SELECT * FROM {"Selection"} INTO {"tmpSelection"}")
                    End If
                    Dim gmObjGestalt As String = IO.Path.Combine(Developer.Globals.Info.TempPath, $"{"gmAutoStyle"}.tab")
                    _miDataGis.MiDo($"Create Table {_miDataGis.HandleQuotes("gmAutoStyle")} (KeyCol Char(32),Value Char(254)) FILE {_miDataGis.HandleQuotes(gmObjGestalt)} TYPE NATIVE Charset ""WindowsLatin1""")
                    _miDataGis.MiDo($"INSERT INTO {"gmAutoStyle"} (KeyCol,Value) VALUES ({_miDataGis.HandleQuotes(columnAutoStyle)}, {_miDataGis.HandleQuotes(columnAutoStyleValue)})")

                    Throw New NotImplementedException("ObjektgestaltungsCalling ermitteln und ausführen")
                Finally
                    _miDataGis.Table("tmpSelection").Close()
                    _miDataGis.Table("gmAutoStyle").Drop()
                End Try
            Else

                ' Uses the caller's DataTable when given, otherwise loads the selection table;
                ' ApplyAutoStyle writes into the first row of this table.
                Dim dtSelection As DataTable = If(dt, _miDataGis.Table(selTableName).GetDataTable)
                'Es können mehrere Stildatensätze zutreffen, je nachdem ob es eine
                'Gruppe oder ein übergeordnetes Objekt ist. Es wird bei allen
                'Stildatensätzen die Linie/ Fläche umgestaltet.
                Try
                    ' Copies into tmpAutoStyle only the style rows defined for this layer, column
                    ' and new value, with each compared value quoted through HandleQuotes.
                    Dim dtResult As Contracts.Gis.IGisData.ITable = _miDataGis.CreateTempTable(StyleTable, "tmpAutoStyle", $"editlayer={_miDataGis.HandleQuotes(mainTableName)} and editspalte={_miDataGis.HandleQuotes(columnAutoStyle)} and Style_bezeichnung={_miDataGis.HandleQuotes(columnAutoStyleValue)}")
                    ' No matching style row leaves the object unchanged and saves nothing.
                    If dtResult.Rows.Count > 0 Then
                        Dim dtStyle As DataTable = dtResult.GetDataTable
                        ApplyAutoStyle(selTableName, mainTableName, dtStyle, dtSelection)
                        'aktualisiert weitere Sach- und gleichnamige Tabellen
                        If dataTableIsDefault Then _miDataGis.Table(mainTableName).SaveDataTable(dtSelection)
                    End If

                Finally
                    ' Closes the temporary result even when applying the style throws, so it does
                    ' not stay open after an error.
                    _miDataGis.Table("tmpAutoStyle").Close()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' ermittelt den neuen Wert für das AutoStyle Feld, um festzustellen, ob Stile aktualisiert werden müssen
        ''' </summary>
        Private Function GetNewStyleValue(ByVal dt As DataTable, ByVal columnAutoStyle As String) As String
            ' Both views list only modified rows, one with their original values and one with
            ' their current values.
            Dim dvModifiedDt As New DataView(dt, Nothing, Nothing, DataViewRowState.ModifiedOriginal)
            Dim dvNewDt As New DataView(dt, Nothing, Nothing, DataViewRowState.ModifiedCurrent)
            'Attention: DataView can be empty, but not NULL
            If dvModifiedDt.Count > 0 AndAlso dvNewDt.Count > 0 Then
                ' Only the first modified row is compared; any further modified rows are ignored.
                Dim v1 = dvModifiedDt(0)(columnAutoStyle)
                Dim v2 = dvNewDt(0)(columnAutoStyle)
                ' A value counts as new only when the current one is not DBNull and differs from
                ' the original: DBNull to "B" or "A" to "B" return "B", while "A" to DBNull,
                ' DBNull to DBNull and "A" to "A" return Nothing, which makes SetAutoStyle stop.
                If v1 Is DBNull.Value AndAlso v2 Is DBNull.Value Then
                    Return Nothing
                ElseIf Not v1 Is DBNull.Value AndAlso v2 Is DBNull.Value Then
                    Return Nothing
                ElseIf v1 Is DBNull.Value AndAlso Not v2 Is DBNull.Value Then
                    Return v2.ToString()
                ElseIf Not v1.Equals(v2) Then
                    Return v2.ToString()
                Else
                    Return Nothing
                End If
            End If
            ' A table with no modified rows, e.g. only added rows or after AcceptChanges, is
            ' treated as no style change.
            Return Nothing
        End Function

        Private Sub ApplyAutoStyle(
            ByVal selTableName As String, ByVal mainTableName As String, ByVal dtStyle As DataTable, ByVal dtSel As DataTable)

            ' Does nothing unless a style file was given and the main table can hold map objects.
            If _useOldObjektgestalung Then
                If Not _miDataGis.Table(mainTableName).Mappable Then Return
                Dim gestaltungUntergruppe As Boolean = False
                Dim linieText As String = " MakePen({0},{1},{2})"
                Dim flaecheText As String = " MakeBrush({0},{1},{2})"

                ' Positions on the selection's first row so obj refers to that row's object; an
                ' empty type string means the row has no object.
                _miDataGis.MiDo("fetch first from " & selTableName)
                Dim Objekttyp As String = _miDataGis.MiEval(selTableName & ".obj", False).Trim
                If Objekttyp = "" Then Return
                ' Only the first matching style row decides the object type and the style values,
                ' even when several rows match.
                Dim styleObjektTyp As Integer = CInt(dtStyle.Rows(0)("objekttyp"))
                ' Style type 1 accepts line objects and type 2 area objects; a mismatch, such as a
                ' Region against a line style, leaves the object unchanged, and any other type
                ' number raises a warning.
                Select Case styleObjektTyp
                    Case 1
                        'Linie
                        Select Case Objekttyp
                            Case "Arc", "Ellipse", "Line", "Polyline"
                                gestaltungUntergruppe = True
                            Case Else
                                'OK
                        End Select
                    Case 2
                        'Fläche
                        Select Case Objekttyp
                            Case "Region", "Rectangle"
                                gestaltungUntergruppe = True
                            Case Else
                                'OK
                        End Select
                    Case Else
                        Throw New CynoDor.Shared.Error.WarningException(Resources.Resources.ERR_0071)
                End Select
                'mit einer definierten Gestaltung darf nicht weitergeschrieben werden!!!
                If gestaltungUntergruppe Then
                    ' tmpObj is a MapBasic variable that carries the object from the fetch to the
                    ' update and is released afterwards with undim.
                    _miDataGis.MiDo("Dim tmpObj As Object", False)
                    ' A width or pattern of 0 is raised to 1 in dtStyle itself, so width 0,
                    ' Linie_Art 2 and Linie_Farbe 255 give " MakePen(1,2,255)".
                    If CInt(dtStyle.Rows(0)("Linie_Breite")) = 0 Then dtStyle.Rows(0)("Linie_Breite") = 1
                    linieText = String.Format(linieText, dtStyle.Rows(0)("Linie_Breite"), dtStyle.Rows(0)("Linie_Art"), dtStyle.Rows(0)("Linie_Farbe"))
                    ' The brush is built only for area styles, since only those get a second alter
                    ' command.
                    If styleObjektTyp = 2 Then
                        If CInt(dtStyle.Rows(0)("Fläche_Muster")) = 0 Then dtStyle.Rows(0)("Fläche_Muster") = 1
                        flaecheText = String.Format(flaecheText, dtStyle.Rows(0)("Fläche_Muster"), dtStyle.Rows(0)("Fläche_Vordergrund"), dtStyle.Rows(0)("Fläche_Hintergrund"))
                    End If
                    ' Fetches the first selection row again, copies its object into tmpObj and
                    ' applies the pen; for areas the next command applies the brush.
                    _miDataGis.MiDo(String.Format("fetch first from {0} {1}tmpObj ={0}.obj {1}alter object tmpObj Info 2, {2}", selTableName, Environment.NewLine, linieText))
                    If styleObjektTyp = 2 Then
                        _miDataGis.MiDo("alter object tmpObj Info 3," & flaecheText)
                    End If
                    'im Temp-Layer speichern
                    _miDataGis.TableMi(mainTableName).RunUpdateCommand($"update {selTableName} set obj = tmpObj where {_miDataGis.RowId} = 1", True)
                    ' Releases tmpObj only after the update has written it into row 1 of the
                    ' selection through the main table.
                    _miDataGis.MiDo("undim tmpObj")

                    'Aktualisieren weitere Sachtabellen und gleichnamige Tabellen Gruppen-, Symbol- und Bermerkungsspalte, falls vorhanden
                    Dim columnName As String = CStr(dtStyle.Rows(0)("GruppenSpalte"))
                    ' Each target column named by the style row is filled only if the selection
                    ' data has that column, and only in its first row; SetAutoStyle saves this
                    ' table only when it loaded the data itself.
                    If dtSel.Columns(columnName) IsNot Nothing Then dtSel.Rows(0)(columnName) = dtStyle.Rows(0)("Gruppe")

                    columnName = CStr(dtStyle.Rows(0)("SymbolSpalte"))
                    If dtSel.Columns(columnName) IsNot Nothing Then dtSel.Rows(0)(columnName) = dtStyle.Rows(0)("Symbol_id")

                    columnName = CStr(dtStyle.Rows(0)("BemerkungSpalte"))
                    If dtSel.Columns(columnName) IsNot Nothing Then dtSel.Rows(0)(columnName) = dtStyle.Rows(0)("Bemerkung")
                End If
            End If
        End Sub
    End Class

End Namespace
