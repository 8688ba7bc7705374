' Keeps the stored ColumnInfo records of a Table in step with the columns the table really has, as
' read from its file or database, and builds a German log text describing what changed.
' GetCorrectedColumnInfos reads the records, hands them to CorrectColumnInfos and reads them again
' afterwards. CorrectColumnInfos adds records for new columns, rewrites mismatched ones, renumbers
' survivors, moves the spatial flag through RepairGeometryColumn, applies mappability ordering,
' deletes vanished records, saves once and formats the log through GetColumnLoggingMessage. All
' queries and saves go through the DataStore from BaseBL, so records created or edited by the
' helpers stay pending until a SaveChanges call.
Imports System.IO
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared.Extensions

Public Class ColumnInfoBL
    Inherits BaseBL

#Region "Constructors"

    ''' <summary>
    ''' The data store is passed to BaseBL, which exposes it as DataStore for every query and save
    ''' in this class.
    ''' </summary>
    Public Sub New(ByVal pm As CynoDor_ProjektManagementDataStore)
        MyBase.New(pm)
    End Sub

#End Region

#Region "Get"

    ''' <summary>
    ''' Loads the table's records, matched by TableID and sorted by SequenceNumber, with Table
    ''' eagerly included. Each record's table reference and the table's whole ColumnInfo collection
    ''' are then lazy-loaded, so callers can move from a column to its sibling columns. A table with
    ''' no records yields an empty list.
    ''' </summary>
    Public Function GetColumnInfos(ByVal tbl As Table) As List(Of ColumnInfo)

        Dim query2 = From c In DataStore.ColumnInfo.Include("Table")
                     Where c.Table.TableID = tbl.TableID
                     Order By c.SequenceNumber
                     Select c

        ' ToList runs the query here, so the loop below works on a fixed list.
        Dim list = query2.ToList

        For Each col In list
            col.TableReference.LazyLoad()
            col.Table.ColumnInfo.LazyLoad()
        Next

        Return list

    End Function

    Public Function GetColumnInfo(ByVal id As Guid) As ColumnInfo
        Dim query = From c In DataStore.ColumnInfo.Include("Table")
                    Where c.ColumnInfoID = id
                    Select c
        ' An unknown id gives Nothing; loading is then skipped and Nothing is returned.
        Dim ci = query.FirstOrDefault
        If ci.IsNotNull Then
            ci.TableReference.LazyLoad()
            ci.Table.ColumnInfo.LazyLoad()
        End If
        Return ci
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' The first read is corrected in place. The second read returns the saved state: deleted
    ''' records are gone, new ones are present, and all are sorted by their new sequence numbers.
    ''' logMessages is empty when nothing changed.
    ''' </summary>
    Public Function GetCorrectedColumnInfos(ByVal tbl As Table,
                                            ByVal doResetOrder As Boolean,
                                            ByVal doCorrectData As Boolean,
                                            ByRef logMessages As String) As List(Of ColumnInfo)

        logMessages = CorrectColumnInfos(tbl, GetColumnInfos(tbl), doResetOrder, doCorrectData)
        Return GetColumnInfos(tbl)

    End Function

    ''' <summary>
    ''' Matches existingColumns against the live columns by case-insensitive name and returns the
    ''' log text. doResetOrder makes DefaultOrder the sequence. doCorrectData allows mismatched
    ''' records to be rewritten; without it, only ordering and geometry repair touch them.
    ''' </summary>
    Public Function CorrectColumnInfos(ByVal tbl As Table,
                                       ByVal existingColumns As List(Of ColumnInfo),
                                       ByVal doResetOrder As Boolean,
                                       ByVal doCorrectData As Boolean) As String

        '-> Tabellenstruktur wieder neu einlesen
        Dim colCount = existingColumns.Count

        '-> Tabellenspalten abfragen
        Dim existingTableColumns As List(Of Column) = tbl.GetColumnsFromTabOrDb().ToList

        ' These lists feed both RepairGeometryColumn and the log. Deleted entries are kept as
        ' records, so they can be removed from the store later.
        Dim addedColumns As New List(Of String)
        Dim changedColumns As New List(Of String)
        Dim colsToDelete As New List(Of ColumnInfo)

        Dim geometryColName = tbl.GetGeometryColumnName

        ' Evaluated once from the stored records. When it is False, every matched record goes
        ' through correction, even one whose own properties already match.
        Dim geoCollectionObjectTableCorrection As Boolean = CheckGeometryCols(existingColumns, geometryColName)

        '-> Neu in DB eingefügte Spalten speichern
        For Each tblColumn As Column In existingTableColumns

            Dim context = tblColumn

            ' Matching here ignores case, like the deletion check below.
            Dim correspondingColumnCount = existingColumns.Where(Function(ci) ci.Name.IsEqual(context.Name, True)).Count

            If correspondingColumnCount = 0 Then

                '-> neue Spalte
                If doResetOrder Then
                    AddNewColumnInfo(tblColumn, tbl, tblColumn.DefaultOrder, geometryColName)
                Else
                    ' Without doResetOrder, new records are appended after the existing count:
                    ' with 5 stored records, two new columns get sequence 5 and then 6, because
                    ' colCount grows after each add.
                    AddNewColumnInfo(tblColumn, tbl, colCount, geometryColName)
                End If

                colCount += 1

                addedColumns.Add(tblColumn.Name)

            Else

                '-> vorhandene Spalte prüfen
                Dim existingColInfo = existingColumns.Where(Function(ci) ci.Name.IsEqual(context.Name, True)).First
                ' A record is correct only if its database properties match the live column
                ' (doResetOrder is passed on) and IsColCorrect accepts its spatial settings.
                Dim colInfoIsCorrect = existingColInfo.HasSameDbPropertiesAs(tblColumn, tbl.Type, doResetOrder) AndAlso IsColCorrect(existingColInfo, geometryColName)

                ' Entered for a wrong record or when the table-wide geometry check failed. In the
                ' second case a correct record is rewritten too, but it is only listed as changed
                ' if a spatial flag flips or its order changes.
                If (Not colInfoIsCorrect OrElse Not geoCollectionObjectTableCorrection) Then
                    '-> Prüfung, ob vorhandener Spaltendatensatz korrigiert werden muss
                    If doCorrectData Then

                        Dim changed = False

                        ' Type, size, format and Index are overwritten from the live column,
                        ' whichever property actually differed.
                        existingColInfo.DataType = tblColumn.DataType

                        existingColInfo.UpdateNetTypeAndFormat(tblColumn)

                        existingColInfo.DataTypeDecimals = tblColumn.DataTypeDecimalplaces
                        existingColInfo.DataTypeLength = tblColumn.DataTypeLength
                        existingColInfo.Index = tblColumn.DefaultOrder

                        ' For tables where IsTab is true, the stored primary key flag is kept.
                        If Not tbl.IsTab Then
                            existingColInfo.IsPrimaryKey = tblColumn.IsPrimaryKey
                        End If

                        '-> Nur wenn Spalte Geometrie ist, prüfen, ob IsUsedSpatial und DisplayName gesetzt sind
                        If existingColInfo.Table.IsDatabase Then
                            If existingColInfo.DataTypeIsGeometry Then

                                ' True when IsSpatial disagrees with whether this is the named
                                ' geometry column. If IsSpatial is Nothing, the comparison yields
                                ' Nothing, which the If below treats as not true, so nothing is
                                ' set.
                                Dim flag = existingColInfo.IsSpatial <> (existingColInfo.Name = geometryColName)

                                If tbl.IsDatabase AndAlso flag Then
                                    existingColInfo.IsSpatial = existingColInfo.Name = geometryColName
                                    changed = True
                                End If

                                ' Inclusion and the OBJECT display name follow IsUsedSpatial, read
                                ' after IsSpatial may have changed above.
                                existingColInfo.IsIncludedInQuery = existingColInfo.IsUsedSpatial

                                existingColInfo.DisplayName = If(existingColInfo.IsUsedSpatial, "OBJECT", String.Empty)

                            Else

                                '-> keine Geometriespalte
                                If tbl.IsDatabase AndAlso existingColInfo.IsSpatial Then
                                    existingColInfo.IsSpatial = False
                                    changed = True
                                End If

                                existingColInfo.DisplayName = String.Empty
                                existingColInfo.IsIncludedInQuery = Not DatabaseInfo.ExcludeColumnTypes.Contains(existingColInfo.DataType.ToLower) AndAlso Not existingColInfo.DataTypeIsGeometry

                            End If
                        End If

                        ' A correct record rewritten only because of the table-wide check is
                        ' reported only when a spatial flag changed here.
                        If Not colInfoIsCorrect OrElse changed Then
                            changedColumns.Add(existingColInfo.Name)
                        End If

                    End If

                    If doResetOrder Then

                        ' The Contains check keeps a name from being listed twice when both data
                        ' and order changed.
                        If existingColInfo.SequenceNumber <> tblColumn.DefaultOrder AndAlso Not changedColumns.Contains(existingColInfo.Name) Then
                            changedColumns.Add(existingColInfo.Name)
                        End If

                        existingColInfo.SequenceNumber = tblColumn.DefaultOrder

                    End If

                End If

            End If

        Next

        '-> Alte zu löschende Spalten speichern
        Dim seqNumber = 0
        ' Surviving records are renumbered 0, 1, 2… in their current order, closing gaps:
        ' sequences 0, 1, 2 with the column at 1 dropped become 0 and 1. DefaultOrder values set
        ' above are compacted the same way. Records created in the first loop are not in this list
        ' and keep their numbers.
        For Each existingColInfo In existingColumns.OrderBy(Function(ec) ec.SequenceNumber).Select(Function(ec) ec)

            '-> Prüfung ob die existierende Spalte noch in der DB existiert
            Dim context = existingColInfo
            Dim columnCount = existingTableColumns.Where(Function(c) c.Name.IsEqual(context.Name, True)).Count
            If columnCount = 0 Then

                '-> Spalte löschen
                colsToDelete.Add(existingColInfo)

            Else

                existingColInfo.SequenceNumber = seqNumber
                seqNumber += 1

            End If

        Next

        Dim tableChanged = False
        ' tableChanged is passed ByRef so the repair can raise it. The repair may also append
        ' names to changedColumns.
        RepairGeometryColumn(tbl, existingColumns, addedColumns, changedColumns, colsToDelete, tableChanged)

        ' A non-empty result both marks the table changed and leads the log sections.
        Dim strMappable As String = SetTableOrderByMappability(tbl)

        tableChanged = tableChanged OrElse strMappable.IsNotEmpty

        '-> die vorhandene Spalte löschen
        For Each delCol In colsToDelete
            ' DeleteObject only marks the record; removal happens at SaveChanges.
            DataStore.DeleteObject(delCol)
        Next

        ' One save commits additions, edits, renumbering, geometry repair and deletions together.
        DataStore.SaveChanges()

        Dim logMessage = GetColumnLoggingMessage(tableChanged, addedColumns, changedColumns, colsToDelete, tbl.DisplayName, strMappable)

        Return logMessage

    End Function

    ''' <summary>
    ''' True only when at most one record is flagged spatial and, if a geometry name is given, a
    ''' record with that name exists, is flagged spatial, and no other record is flagged. With an
    ''' empty name, only the first condition applies. Example: name GEOM with GEOM unflagged fails
    ''' the third test, so the result is False.
    ''' </summary>
    Private Function CheckGeometryCols(ByVal existingColumns As List(Of ColumnInfo), ByVal nameGeoCol As String) As Boolean

        Dim hasLessThanTwoGeometryColumns = existingColumns.Where(Function(c) c.IsSpatial.GetValueOrDefault).Count < 2
        Dim isGeometryColumnNameExisting = nameGeoCol.IsEmpty OrElse existingColumns.Where(Function(c) c.Name.IsEqual(nameGeoCol, True)).Count > 0
        Dim isGeometryColumnNotExistingAndNameGeoColExists = nameGeoCol.IsEmpty OrElse existingColumns.Where(Function(c) Not (c.IsSpatial.HasValue AndAlso c.IsSpatial.Value) AndAlso c.Name.IsEqual(nameGeoCol, True)).Count = 0
        Dim OtherColumnIsGeoColumn = nameGeoCol.IsEmpty OrElse existingColumns.Where(Function(c) c.IsSpatial.HasValue AndAlso c.IsSpatial.Value AndAlso Not c.Name.IsEqual(nameGeoCol, True)).Count = 0

        Return hasLessThanTwoGeometryColumns AndAlso isGeometryColumnNameExisting AndAlso isGeometryColumnNotExistingAndNameGeoColExists AndAlso OtherColumnIsGeoColumn

    End Function

    ''' <summary>
    ''' Only database tables are checked; other tables always pass. A geometry-typed column that is
    ''' included must be used spatially, a spatially used column must be included, and the display
    ''' name must be OBJECT (ignoring case) exactly when the column is used spatially.
    ''' </summary>
    Private Function IsColCorrect(ByVal col As ColumnInfo, ByVal nameGeoCol As String) As Boolean

        If col.Table.IsDatabase Then

            Dim isSpatialColumnAndNotUsedInSpatialeObject As Boolean = CBool(col.DataTypeIsGeometry AndAlso col.IsIncludedInQuery AndAlso Not col.IsUsedSpatial)
            Dim isNotSpatialColumnAndUsedInSpatialeObject As Boolean = If(col.IsUsedSpatial, CBool(col.IsIncludedInQuery), True)
            Dim hasRightDisplayName = col.DisplayName.IsEqual("OBJECT", True) AndAlso col.IsUsedSpatial OrElse Not col.DisplayName.IsEqual("OBJECT", True) AndAlso Not col.IsUsedSpatial

            Dim isCorrect = (Not isSpatialColumnAndNotUsedInSpatialeObject AndAlso isNotSpatialColumnAndUsedInSpatialeObject) AndAlso hasRightDisplayName

            ' This name comparison is case-sensitive. The named geometry column must also be used
            ' spatially.
            If col.Table.IsNotNull AndAlso col.Name = nameGeoCol Then
                Return isCorrect AndAlso col.IsUsedSpatial
            End If

            Return isCorrect

        End If

        Return True

    End Function

    ''' <summary>
    ''' Each section is a heading followed by one line per entry. A section still equal to its bare
    ''' heading had no entries and is dropped. The result is empty when every section and
    ''' mappableMessage are empty.
    ''' </summary>
    Private Function GetColumnLoggingMessage(ByVal tableChanged As Boolean,
                                             ByVal addedColumns As List(Of String),
                                             ByVal changedColumns As List(Of String),
                                             ByVal colsToDelete As List(Of ColumnInfo),
                                             ByVal tblName As String,
                                             ByVal mappableMessage As String) As String

        Dim result = String.Empty

        Dim msgTblChanged = String.Format("  Die Tabelle {0} wurde aktualisiert. {1}",
                                              tblName.Highlight,
                                              Environment.NewLine)

        Dim msgAddedCols = String.Format("  Die folgenden Spalten wurden hinzugefügt: {0}",
                                             Environment.NewLine)

        Dim msgCorrectedCols = String.Format("  Die folgenden Spalten wurden aktualisiert: {0}",
                                                 Environment.NewLine)

        Dim msgDeletedCols = String.Format("  Die folgenden Spalten wurden gelöscht: {0}",
                                               Environment.NewLine)

        ' These untouched copies of the headings let the checks below detect sections that
        ' received no entries.
        Dim startMsgAddedCols = String.Format("  Die folgenden Spalten wurden hinzugefügt: {0}",
                                             Environment.NewLine)

        Dim startMsgCorrectedCols = String.Format("  Die folgenden Spalten wurden aktualisiert: {0}",
                                                 Environment.NewLine)

        Dim startMsgDeletedCols = String.Format("  Die folgenden Spalten wurden gelöscht: {0}",
                                               Environment.NewLine)

        '-> Liste der hinzugefügten Spalten aufbauen
        For Each col In addedColumns
            ' Each entry line is indented and ends with a space before the newline.
            msgAddedCols = String.Format("{0}    - {1} {2}", msgAddedCols, col, Environment.NewLine)
        Next

        '-> Liste der aktualisierten Spalten aufbauen
        For Each col In changedColumns
            msgCorrectedCols = String.Format("{0}    - {1} {2}", msgCorrectedCols, col, Environment.NewLine)
        Next

        '-> Liste der gelöschten Spalten aufbauen
        For Each col In colsToDelete
            msgDeletedCols = String.Format("{0}    - {1} {2}", msgDeletedCols, col.Name, Environment.NewLine)
        Next

        If msgAddedCols = startMsgAddedCols Then
            msgAddedCols = String.Empty
        End If

        If msgCorrectedCols = startMsgCorrectedCols Then
            msgCorrectedCols = String.Empty
        End If

        If msgDeletedCols = startMsgDeletedCols Then
            msgDeletedCols = String.Empty
        End If

        ' The table line survives only when tableChanged is set, whatever the column lists
        ' contain.
        If tableChanged = False Then
            msgTblChanged = String.Empty
        End If

        If msgAddedCols.IsEmpty AndAlso
            msgCorrectedCols.IsEmpty AndAlso
            msgDeletedCols.IsEmpty AndAlso
            msgTblChanged.IsEmpty AndAlso
            mappableMessage.IsEmpty Then

            result = String.Empty

        Else

            '-> wenn Änderungen
            If msgTblChanged.IsNotEmpty Then
                result = String.Format("{0}{1}", result, msgTblChanged)
            End If

            If mappableMessage.IsNotEmpty Then
                ' Sections appear in this order: table, mappability, added, changed, deleted.
                result = String.Format("{0}{1}", result, mappableMessage)
            End If

            If msgAddedCols.IsNotEmpty Then
                result = String.Format("{0}{1}", result, msgAddedCols)
            End If

            If msgCorrectedCols.IsNotEmpty Then
                result = String.Format("{0}{1}", result, msgCorrectedCols)
            End If

            If msgDeletedCols.IsNotEmpty Then
                result = String.Format("{0}{1}", result, msgDeletedCols)
            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' For tables with a FilePath, the file is looked for in the network path, then the local path,
    ''' then FileName as given. If none exists, a WarningException stops before any correction.
    ''' Tables without a FilePath skip the check. The log text from CorrectColumnInfos is discarded.
    ''' </summary>
    Public Sub RefreshColumnInfosOfNewTable(ByVal tbl As Table, ByVal existingColumns As List(Of ColumnInfo), ByVal doResetOrder As Boolean, ByVal doCorrectData As Boolean)

        If tbl.FilePath.IsNotNull Then

            '-> Netzwerkverzeichnis suchen
            Dim existingFile = Path.Combine(tbl.FilePath.NetworkPath, tbl.FileName)

            '-> lokales Verzeichnis suchen
            If Not File.Exists(existingFile) AndAlso tbl.FilePath.LocalPath IsNot Nothing Then
                existingFile = Path.Combine(tbl.FilePath.LocalPath, tbl.FileName)
            End If

            '-> prüfen, ob am Ort die Datei existiert
            If Not File.Exists(existingFile) Then
                existingFile = tbl.FileName
            End If

            '-> Datei nicht vorhanden, dann Fehlermeldung anzeigen
            If Not File.Exists(existingFile) Then
                Throw New Global.CynoDor.Shared.Error.WarningException("Auf die Tabelle kann nicht zugegriffen werden")
            End If

        End If

        CorrectColumnInfos(tbl, existingColumns, doResetOrder, doCorrectData)

    End Sub

    Public Function AddNewColumnInfo(ByVal col As Column, ByVal tbl As Table, ByVal seqNo As Integer, ByVal nameGeoCol As String) As ColumnInfo

        ' The new record gets a fresh Guid. It is added to DataStore before being linked to tbl,
        ' and nothing is saved here, so the caller's SaveChanges commits it.
        Dim ci As ColumnInfo = ColumnInfo.CreateColumnInfo(Guid.NewGuid, col.Name, String.Empty, String.Empty, col.DataType, seqNo)

        DataStore.AddToColumnInfo(ci)
        ci.Table = tbl
        ci.DataTypeDecimals = col.DataTypeDecimalplaces
        ci.DataTypeLength = col.DataTypeLength
        ci.NetType = col.Type.FullName
        ci.Index = col.DefaultOrder

        ' Runs after NetType is set from col.Type, so it can still adjust type and format.
        ci.UpdateNetTypeAndFormat(col)

        ci.IsPrimaryKey = col.IsPrimaryKey
        ci.IsForSearchDialog = False
        ' Starts as tbl.IsTab, so every column of such a table is included. For other tables, only
        ' columns whose lower-cased type is in neither ExcludeColumnTypes nor DataTypesGeometry
        ' are switched on below.
        ci.IsIncludedInQuery = tbl.IsTab

        If Not DatabaseInfo.ExcludeColumnTypes.Contains(col.DataType.ToLower) AndAlso Not DatabaseInfo.DataTypesGeometry.Contains(col.DataType.ToLower) Then
            ci.IsIncludedInQuery = True
        End If

        ' Exact, case-sensitive name match. Every other column is explicitly marked as
        ' non-geometry.
        If tbl.IsNotNull AndAlso ci.Name = nameGeoCol Then
            ci.SetAsGeometry(True)
        Else
            ci.SetAsGeometry(False)
        End If

        Return ci

    End Function

    ''' <summary>
    ''' The flag is set on the caller's object and then copied to the stored record and saved by
    ''' UpdateColumnInfo.
    ''' </summary>
    Public Sub UpdateColumnInfoIsForSearchDialog(ByVal column As ColumnInfo, ByVal flag As Boolean)
        column.IsForSearchDialog = flag
        UpdateColumnInfo(column)
    End Sub

    ''' <summary>
    ''' Finds the stored record with the same ID; an unknown ID returns without saving. Only the
    ''' listed properties are copied, so fields such as IsSpatial, Index and the table link keep
    ''' their stored values.
    ''' </summary>
    Public Sub UpdateColumnInfo(ByVal columnInfo As ColumnInfo)

        Dim queryCi = From c In DataStore.ColumnInfo
                      Where c.ColumnInfoID = columnInfo.ColumnInfoID
                      Select c

        Dim ci = queryCi.FirstOrDefault

        If ci.IsNull Then
            Exit Sub
        End If

        With columnInfo
            ci.UpdateNetTypeAndFormat(columnInfo)
            ci.DataTypeDecimals = .DataTypeDecimals
            ci.DataTypeLength = .DataTypeLength
            ci.DisplayName = .DisplayName
            ci.Format = .Format
            ci.HasFileLink = .HasFileLink
            ci.HasHyperlink = .HasHyperlink
            ci.HasPictureHeaderLink = .HasPictureHeaderLink
            ci.IsForEqualitySearch = .IsForEqualitySearch
            ci.IsForFileCard = .IsForFileCard
            ci.IsForSearchDialog = .IsForSearchDialog
            ci.IsIncludedInQuery = .IsIncludedInQuery
            ci.IsPrimaryKey = .IsPrimaryKey
            ci.Name = .Name
            ci.SequenceNumber = .SequenceNumber
        End With

        DataStore.SaveChanges()

    End Sub

    Private Sub RepairGeometryColumn(ByVal tbl As Table, ByVal existingColumns As List(Of ColumnInfo), ByVal addedColumns As List(Of String), ByRef changedColumns As List(Of String), ByVal colsToDelete As List(Of ColumnInfo), ByRef tableChanged As Boolean)

        ' Geometry repair applies only to tables that are not database tables.
        If tbl.IsDatabase Then
            Exit Sub
        End If

        ' A union snapshot of names, without duplicates. Names appended to changedColumns below
        ' are not added to it.
        Dim addedAndChangedColumns = addedColumns.Select(Function(ac) ac).Union(changedColumns.Select(Function(cc) cc)).Union(colsToDelete.Select(Function(dc) dc.Name)).ToList

        Dim geometryColName = tbl.GetGeometryColumnName

        ' Only the first record flagged spatial is considered.
        Dim geometry = existingColumns.Where(Function(c) c.IsSpatial.GetValueOrDefault).Select(Function(c) c).FirstOrDefault

        ' Repair when no record is flagged but a geometry name exists, or when the flagged
        ' record's name differs from it, ignoring case. Example: flagged SHAPE with name GEOM
        ' clears SHAPE and flags GEOM.
        If geometry.IsNull AndAlso geometryColName.IsNotEmpty OrElse geometry.IsNotNull AndAlso Not geometryColName.IsEqual(geometry.Name, True) Then

            If geometry.IsNotNull Then

                If Not addedAndChangedColumns.Contains(geometry.Name) Then
                    changedColumns.Add(geometry.Name)
                End If

                geometry.SetAsGeometry(False)

            End If

            If geometryColName.IsNotEmpty Then

                ' Case-sensitive lookup. If no record has exactly this name, nothing is flagged,
                ' but tableChanged is still set.
                Dim colList = existingColumns.Where(Function(c) c.Name = geometryColName).Select(Function(c) c).FirstOrDefault

                If colList.IsNotNull Then

                    If Not addedAndChangedColumns.Contains(colList.Name) Then
                        changedColumns.Add(colList.Name)
                    End If

                    colList.SetAsGeometry(True)

                End If

                tableChanged = True

            Else

                tableChanged = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' IsTab tables are checked through MITabFileInfo on the file on disk; others are checked
    ''' through DatabaseInfo when DatabasePath is set. A missing file or path leaves the result
    ''' empty, so mappability neither marks the table changed nor adds log text.
    ''' </summary>
    Private Function SetTableOrderByMappability(ByVal tbl As Table) As String

        Dim result As String = String.Empty

        If tbl.IsTab Then

            Dim fileName = tbl.FilePath.GetFullName(tbl.FileName)

            If File.Exists(fileName) Then
                result = tbl.SetOrderByMappability(MITabFileInfo.TableIsMappable(fileName))
            End If

        Else

            If tbl.DatabasePath.IsNotNull Then
                result = tbl.SetOrderByMappability(DatabaseInfo.TableIsMappable(tbl))
            End If

        End If

        Return result

    End Function

#End Region

End Class
