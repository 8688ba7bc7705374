' Applies automatic styling to MapInfo objects when the value of a style-driving column changes.
' The constructor takes the MapInfo data from either a pure MapInfo or a mixed GIS and picks one
' of two modes, depending on whether a style file is given. SetAutoStyle finds the new style
' value. Without a style file, it writes the column and value into a temporary gmAutoStyle table
' and runs a MapInfo menu command whose ID comes from the table's group. With a style file, it
' looks up matching rows in the style table, and ApplyAutoStyle changes the first selected
' object's pen and brush and fills the classification columns. Temporary tables are closed or
' dropped in Finally blocks.
Option Explicit On
Option Strict On

Imports CynoDor.Data.Constants
Imports CynoDor.Contracts.Gis
Imports CynoDor.Gis
Imports System.Data
Imports CynoDor.Extensions
Imports CynoDor.Shared.Error
Imports CynoDor.Resources
Imports System.IO

Namespace Objektgestaltung
Friend Class ObjektgestaltungBL

    ''' <summary>
    ''' Set only for the MapInfo and MapInfoMix GIS types; any other type leaves it Nothing and the
    ''' constructor throws.
    ''' </summary>
    Private ReadOnly _miDataGis As MapInfo.Data
    ''' <summary>
    ''' True when a style file name was given; this selects the style-table path in SetAutoStyle and
    ''' ApplyAutoStyle.
    ''' </summary>
    Private ReadOnly _useOldObjektgestalung As Boolean


    Friend Sub New(ByVal styleFile As String, ByVal gis As Contracts.Gis.IGisData)
        Select Case gis.GisType
            Case IGis.GisType.MapInfo
                ' TryCast yields Nothing when the object is not MapInfo.Data, which leads to the
                ' WarningException below.
                _miDataGis = TryCast(gis, MapInfo.Data)
            Case IGis.GisType.MapInfoMix
                _miDataGis = TryCast(gis, Gis.Mix.Data).MiDataGis
        End Select
        If _miDataGis.IsNull Then Throw New WarningException("Die Objektgestaltung benötigt ein MapInfo.")

        Me.StyleFile = styleFile
        _useOldObjektgestalung = styleFile.IsNotEmpty
        ' The style-table mode needs the style table already open in MapInfo. Its name is the file
        ' name without extension, so "C:\x\Styles.tab" requires a table named "Styles".
        If _useOldObjektgestalung AndAlso Not _miDataGis.Table(StyleTable).Open Then
            Throw New Exception(String.Format(Resources.DLG_0222, StyleTable))
        End If
    End Sub

    Friend ReadOnly Property StyleFile() As String
    ''' <summary>
    ''' Derived from StyleFile on each read.
    ''' </summary>
    Friend ReadOnly Property StyleTable() As String
        Get
            Return System.IO.Path.GetFileNameWithoutExtension(StyleFile)
        End Get
    End Property
    ''' <summary>
    ''' Cache for the menu command ID; the value 0 means it has not been computed yet.
    ''' </summary>
    Private Property GruppenItemId() As Integer

    ''' <summary>
    ''' Reads Gruppen_id for the table from relationen, then that group's itemID from Gruppen, each
    ''' from the first row of a temporary query table. It adds 3000 to get the menu command ID, so
    ''' itemID 5 gives 3005. Once cached, that value is returned for any tableName.
    ''' </summary>
    Private Function GetGruppenItemId(ByVal tableName As String) As Integer
        If GruppenItemId = 0 Then
            Try
                _miDataGis.Mido(String.Format("SELECT {0} FROM {1} WHERE {2}={3} INTO {4} NOSELECT", _
                                              "Gruppen_id", "relationen", _
                                              "Tabelle", _miDataGis.HandleQuotes(tableName), _
                                              "tmpRelationen"))
                Dim gruppenID As Integer = CInt(_miDataGis.Table("tmpRelationen").GetRawValue("Gruppen_id", 0))

                _miDataGis.Mido(String.Format("SELECT {0} FROM {1} WHERE {2}={3} INTO {4} NOSELECT", _
                                              "itemID", "Gruppen", _
                                              "Gruppen_id", gruppenID, _
                                              "tmpGruppen"))
                Dim itemID As Integer = CInt(_miDataGis.Table("tmpGruppen").GetRawValue("itemID", 0))
                GruppenItemId = (itemID + 3000)
            Finally
                _miDataGis.Table("tmpGruppen").Close()
                _miDataGis.Table("tmpRelationen").Close()
            End Try
        End If
        Return GruppenItemId
    End Function

    Friend Sub SetAutoStyle(ByVal columnAutoStyle As String, ByVal selTableName As String, ByVal mainTableName As String)
        SetAutoStyle(columnAutoStyle, selTableName, mainTableName, Nothing)
    End Sub

    ''' <summary>
    ''' When dt is given, only a value that changed in dt counts. Without dt, the value is read from
    ''' the first row of the selection table.
    ''' </summary>
    Friend Sub SetAutoStyle(ByVal columnAutoStyle As String, ByVal selTableName As String, ByVal mainTableName As String, ByVal dt As DataTable)
        If columnAutoStyle.IsEmpty Then Return

        Dim autoStyleValue As String
        Dim dtIsNothing As Boolean = False
        If dt.IsNull Then
            autoStyleValue = CStr(_miDataGis.Table(selTableName).GetRawValue(columnAutoStyle, 0))
            ' Records that the row data came from the selection table here, so the style-table
            ' path saves it back to the main table afterwards.
            dtIsNothing = True
        Else
            autoStyleValue = GetNewStyleValue(dt, columnAutoStyle)
        End If
        ' Nothing means there is no style value or no change, so there is nothing to apply.
        If autoStyleValue.IsNull Then Return

        If Not _useOldObjektgestalung Then
            Try
                ' Both branches produce tmpSelection: a copy of the named selection table when it
                ' differs from the main table, or else a copy of MapInfo's current Selection.
                If Not selTableName.IsEqual(mainTableName, True) Then
                    _miDataGis.Mido(String.Format("SELECT * FROM {0} INTO {1}", selTableName, "tmpSelection"))
                Else
                    _miDataGis.Mido(String.Format("SELECT * FROM {0} INTO {1}", "Selection", "tmpSelection"))
                End If

                ' A native temporary table gmAutoStyle is created in the temp folder and gets one
                ' row holding the column name and its new value. After that, the group's menu
                ' command is run.
                Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), String.Format("{0}.tab", "gmAutoStyle"))
                _miDataGis.Mido(String.Format("Create Table {0} (KeyCol Char(32),Value Char(254)) FILE {1} TYPE NATIVE Charset ""WindowsLatin1""", _miDataGis.HandleQuotes("gmAutoStyle"), _miDataGis.HandleQuotes(path)))

                _miDataGis.Mido(String.Format("INSERT INTO {0} (KeyCol,Value) VALUES ({1}, {2})", "gmAutoStyle", _miDataGis.HandleQuotes(columnAutoStyle), _miDataGis.HandleQuotes(autoStyleValue)))
                _miDataGis.RunMenuCommandId(GetGruppenItemId(mainTableName))
            Finally
                _miDataGis.Table("tmpSelection").Close()
                _miDataGis.Table("gmAutoStyle").Drop()
            End Try
        Else
            ' Uses the caller's DataTable when there is one; otherwise it reads the selection
            ' table into a new one.
            Dim dtSel = If(dt, _miDataGis.Table(selTableName).GetDataTable())
            Try
                ' Finds style rows whose editlayer is the main table, editspalte is the column and
                ' Style_bezeichnung is the new value. Nothing happens when no row matches, and
                ' only the first match is used in ApplyAutoStyle.
                Dim autoStyleTab = _miDataGis.CreateTempTable(StyleTable, "tmpAutoStyle", _
                                                              String.Format("editlayer={0} and editspalte={1} and Style_bezeichnung={2}", _
                                                                              _miDataGis.HandleQuotes(mainTableName), _
                                                                              _miDataGis.HandleQuotes(columnAutoStyle), _
                                                                              _miDataGis.HandleQuotes(autoStyleValue)))
                If autoStyleTab.Rows.Count > 0 Then
                    Dim dtStyle = autoStyleTab.GetDataTable()

                    ApplyAutoStyle(selTableName, mainTableName, dtStyle, dtSel)
                    ' Saves back only when dtSel was read from the selection table here rather
                    ' than passed in.
                    If dtIsNothing Then
                        _miDataGis.Table(mainTableName).SaveDataTable(dtSel)
                    End If
                End If
            Finally
                _miDataGis.Table("tmpAutoStyle").Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Compares the original and current value of the first modified row. It returns Nothing when
    ''' no row is modified or the new value is DBNull. It returns the new text when the old value
    ''' was DBNull, or otherwise when the two Object references differ. For example, old "A" and new
    ''' DBNull give Nothing, while old DBNull and new "B" give "B".
    ''' </summary>
    Private Function GetNewStyleValue(ByVal dt As DataTable, ByVal columnAutoStyle As String) As String
        ' Both views list only modified rows, one showing original values and one showing current
        ' values, so index 0 in each refers to the same first modified row.
        Dim dvOriginal As DataView = New DataView(dt, Nothing, Nothing, DataViewRowState.ModifiedOriginal)
        Dim dvModified As DataView = New DataView(dt, Nothing, Nothing, DataViewRowState.ModifiedCurrent)
        If dvOriginal.Count > 0 AndAlso dvModified.Count > 0 Then
            Dim oldValue As Object = dvOriginal(0)(columnAutoStyle)
            Dim newValue As Object = dvModified(0)(columnAutoStyle)
            If oldValue Is DBNull.Value AndAlso newValue Is DBNull.Value OrElse _
               oldValue IsNot DBNull.Value AndAlso newValue Is DBNull.Value Then
                Return Nothing
            ElseIf oldValue Is DBNull.Value AndAlso newValue IsNot DBNull.Value Then
                Return newValue.ToString
            ElseIf oldValue IsNot newValue Then
                Return newValue.ToString
            End If
        End If
        Return Nothing
    End Function

    Private Sub ApplyAutoStyle(ByVal selTableName As String, ByVal mainTableName As String, ByVal dtStyle As DataTable, ByVal dtSel As DataTable)
        ' Acts only in style-table mode and only when the main table is mappable.
        If _useOldObjektgestalung Then
            '---------------------------------------------------------------------------------------------
            '********************************* alte Objektgestaltung ***********************************
            '---------------------------------------------------------------------------------------------
            If Not _miDataGis.Table(mainTableName).Mappable Then Return

            'Setzen der Farben usw.
            Dim updateDone As Boolean = False
            Dim pstrPen As String = " MakePen({0},{1},{2})"
            Dim pstrBrush As String = " MakeBrush({0},{1},{2})"

            Dim retVal As String
            ' Moves to the first selection row and reads its object type name through a MapBasic
            ' evaluation; an empty result means the row has no object.
            _miDataGis.Mido("fetch first from " & selTableName)
            retVal = _miDataGis.MiEval(selTableName & ".obj", False).Trim
            If retVal = "" Then Return

            Dim objektArt As Integer
            ' objekttyp 1 accepts only line-type objects and 2 only area objects. A mismatched
            ' object leaves everything unchanged, and any other objekttyp throws.
            objektArt = CInt(dtStyle.Rows(0)("objekttyp"))
            Select Case objektArt
                Case 1 'Grafikobjekt: Linienobjekte
                    Select Case retVal
                        Case "Arc", "Ellipse", "Line", "Polyline"
                            updateDone = True
                        Case Else
                            'nichts tun
                    End Select
                Case 2
                    Select Case retVal
                        Case "Region", "Rectangle"
                            updateDone = True
                        Case Else
                            'nichts tun
                    End Select
                Case Else
                    Throw New WarningException(Resources.ERR_0071)
            End Select

            If updateDone Then
                ' The MapBasic variable tmpObj is loaded from the first selected object, altered,
                ' written back by the update on the row where RowId is 1, and then undimmed.
                _miDataGis.Mido("Dim tmpObj As Object", False)

                ' A width of 0 is replaced by 1 in the in-memory style row before formatting, so
                ' Linie_Breite 0, Linie_Art 2 and Linie_Farbe 255 give " MakePen(1,2,255)".
                ' Fläche_Muster 0 is raised to 1 the same way.
                If CInt(dtStyle.Rows(0)("Linie_Breite")) = 0 Then
                    dtStyle.Rows(0)("Linie_Breite") = 1
                End If

                With dtStyle.Rows(0)
                    pstrPen = String.Format(pstrPen, .Item("Linie_Breite"), .Item("Linie_Art"), .Item("Linie_Farbe"))
                End With

                If objektArt = 2 Then
                    If CInt(dtStyle.Rows(0)("Fläche_Muster")) = 0 Then
                        dtStyle.Rows(0)("Fläche_Muster") = 1
                    End If

                    With dtStyle.Rows(0)
                        pstrBrush = String.Format(pstrBrush, .Item("Fläche_Muster"), _
                                                  .Item("Fläche_Vordergrund"), .Item("Fläche_Hintergrund"))
                    End With
                End If

                ' Info 2 sets the object's pen; the brush (Info 3) is set next, and only for area
                ' objects.
                _miDataGis.Mido(String.Format("fetch first from {0} {1}tmpObj ={0}.obj {1}alter object tmpObj Info 2, {2}", selTableName, System.Environment.NewLine, pstrPen))
                If objektArt = 2 Then
                    _miDataGis.Mido("alter object tmpObj Info 3," & pstrBrush)
                End If

                'Style übertragen
                _miDataGis.TableMi(mainTableName).RunUpdateCommand(
                                String.Format("update {0} set obj = tmpObj where {1} = 1", selTableName, _miDataGis.RowId), True)

                _miDataGis.Mido("undim tmpObj")

                'setzen der Klassifikationswerte
                Dim colName As String = CStr(dtStyle.Rows(0)("GruppenSpalte"))
                ' Each classification value is copied into the first dtSel row only when the
                ' column named in the style row exists there.
                If dtSel.Columns(colName) IsNot Nothing Then
                    dtSel.Rows(0)(colName) = dtStyle.Rows(0)("Gruppe")
                End If

                colName = CStr(dtStyle.Rows(0)("SymbolSpalte"))
                If dtSel.Columns(colName) IsNot Nothing Then
                    dtSel.Rows(0)(colName) = dtStyle.Rows(0)("Symbol_id")
                End If

                colName = CStr(dtStyle.Rows(0)("BemerkungSpalte"))
                If dtSel.Columns(colName) IsNot Nothing Then
                    dtSel.Rows(0)(colName) = dtStyle.Rows(0)("Bemerkung")
                End If
            End If
        End If
    End Sub

End Class
End Namespace
