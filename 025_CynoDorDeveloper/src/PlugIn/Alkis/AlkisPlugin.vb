' Fills temporary tables that two dialogs of the Alkis record card show, and closes them when the
' dialog closes. BeforeDialogSet branches on the dialog ID and then on the table type of the
' "Flurstücke" table. MapInfo tables get MapBasic statements through MiDataGis. SQL Server, Oracle
' and PostgreSQL tables get SQL through MixDataGis. AfterDialogClosed closes the same temp tables
' by the same two switches, so a table created here for one dialog stays open until that dialog
' closes. Dialog 4 reads tmpDevFlurstück, which only the dialog 1 branch creates.
Imports CynoDor.Contracts.Developer.PlugIn
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Gis.Mix
Imports CynoDor.Res
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts
Imports CynoDor.Shared.Error.Error
Imports MiData = CynoDor.Gis.MapInfo.Data
Imports MixData = CynoDor.Gis.Mix.Data


Namespace PlugIn.Alkis
''' <summary>
''' Alkis-Auswertung
''' </summary>
Public Class AlkisPlugin
    Inherits BasePlugIn

#Region "Private Fields"
    ''' <summary>
    ''' Temp copy of the current parcel rows. Dialog 4 uses it as the parcel geometry.
    ''' </summary>
    Private Const TempTableFlurstueck As String = "tmpDevFlurstück"
    ''' <summary>
    ''' Single-value result table of dialog 4: the summed intersection area in column col1 (or the
    ''' unnamed MapInfo expression column).
    ''' </summary>
    Private Const TempTableTatsaechlicheNutzungArea As String = "tmpDevNutzungArea"
    Private Const TblNameFlurstück As String = "Flurstücke"
    Private Const TblNameGrundbuch As String = "Grundbuch"
    Private Const TblNameGrundbuchAuszug As String = "GrundbuchAuszug"
    Private Const TblNameNamensnummer As String = "Namensnummer"
    Private Const ColNameIndex1 As String = "index1"
    Private Const ColNameSpGeometry As String = "SP_GEOMETRY"
    Private Const ColNameGeoloc As String = "GEOLOC"

#End Region

    ''' <summary>
    ''' MapInfo-specific view of DataGis, used only in MiTable branches.
    ''' </summary>
    Private ReadOnly Property MiDataGis As MiData
        Get
            Return DataGis.ToMiDataGis
        End Get
    End Property

    ''' <summary>
    ''' View of DataGis for the database-backed table types.
    ''' </summary>
    Private ReadOnly Property MixDataGis As MixData
        Get
            Return DataGis.ToMixDataGis
        End Get
    End Property

    Private ReadOnly Property CurrentDialogInfo As GcfDialogInfo
        Get
            Return TryCast(KarteiBl, KarteiBL).DlgInfo
        End Get
    End Property

    ''' <summary>
    ''' Decided by the "Flurstücke" table, not by the current selection, so every branch follows the
    ''' type of the parcel table.
    ''' </summary>
    Private ReadOnly Property AlkisType As IGis.TableType
        Get
            Return DataGis.Table(TblNameFlurstück).TableType
        End Get
    End Property

#Region "Protected Methods"
    Protected Overrides Sub BeforeDialogSet()
        Try
            ' Dialog IDs other than 1 and 4 create nothing.
            Select Case CurrentDialogInfo.ID

                Case 1 'Grundbuch-Einsicht
                    ' Datentabelle mit Grundbuchdaten füllen 
                    Dim index1Value As String = CStr(DataGis.Table(KarteiBl.GetSelectionNameCurrent).GetRawValue(ColNameIndex1, 0))
                    Select Case AlkisType
                        Case IGis.TableType.MiTable
                            Dim nameColBeschreibung As String = "Beschreibung"
                            ' Older Namensnummer tables name the description column differently.
                            ' Example: if "Beschreibung" is missing, the fourth selected column
                            ' becomes Namensnummer.Rechtsgemeinschaft_Beschreibung.
                            If Not MiDataGis.Table(TblNameNamensnummer).Column(nameColBeschreibung).Exists Then
                                nameColBeschreibung = "Rechtsgemeinschaft_Beschreibung"
                            End If

                            Dim colNamesBuchung As String = "Buchung.BuchungsblattNr, " &
                                                            "Buchung.Buchungsbezirk, " &
                                                            "Buchung.Buchungsart, " &
                                                            "Buchung.LfdNr_Buchungsblatt, " &
                                                            "Buchung.AufteilungsplanNr, " &
                                                            "Buchung.Sondereigentum, " &
                                                            "Buchung.Buchungstext, " &
                                                            "Buchung.Buchungsumfang, " &
                                                            "Buchung.Anteil_Buchungsblatt"
                            ' Every placeholder except {4} is the Namensnummer table name; {4} is
                            ' the description column chosen above.
                            Dim colNamesNamensnummer As String = String.Format("{0}.LfdNr_Person, " &
                                                            "{1}.Anteil_Person, " &
                                                            "{2}.Rechtsgemeinschaft, " &
                                                            "{3}.{4}, " &
                                                            "{5}.Eigentümerart, " &
                                                            "{6}.PersonenID",
                                                            TblNameNamensnummer, TblNameNamensnummer, TblNameNamensnummer, TblNameNamensnummer, nameColBeschreibung, TblNameNamensnummer, TblNameNamensnummer)

                            ' Joins each booking to its persons by index0 and keeps only bookings
                            ' of the selected parcel. MapBasic's INTO ... NOSELECT writes the
                            ' result to the table "Grundbuch" without changing the user's
                            ' selection. HandleQuotes prepares the key value for the statement.
                            Dim sql As String = String.Format("SELECT {0}, {1} FROM Buchung, Namensnummer " &
                                                              "WHERE Buchung.index0 = Namensnummer.index0 AND Buchung.index1={2} " &
                                                              "ORDER BY index0 INTO {3} NOSELECT",
                                                              colNamesBuchung, colNamesNamensnummer, MiDataGis.HandleQuotes(index1Value), TblNameGrundbuch)
                            MiDataGis.MiDo(sql)

                        Case Else
                            ' Same five-argument form as the parcel copy below: rows of Grundbuch
                            ' whose index1 equals the parcel key go into the temp table
                            ' GrundbuchAuszug. AfterDialogClosed closes that one.
                            MixDataGis.CreateTempTable(TblNameGrundbuch, TblNameGrundbuchAuszug, ColNameIndex1, index1Value, True)
                    End Select

                    ' Alkistabelle kopieren
                    DataGis.CreateTempTable(KarteiBl.GetSelectionNameCurrent, TempTableFlurstueck, ColNameIndex1, index1Value, True)

                Case 4 ' Realnutzung
                    Select Case AlkisType

                        Case IGis.TableType.MiTable
                            Try
                                ' Positions tmpDevFlurstück on its first row, so {0}.obj in the
                                ' next statement is that parcel's geometry.
                                MiDataGis.MiDo(String.Format("Fetch First FROM {0}", TempTableFlurstueck))
                                MiDataGis.SetTableBounds(KarteiBl.GetSelectionNameCurrent)
                                ' ProportionOverlap gives the share of each land-use object lying
                                ' inside the parcel; multiplied by its area it yields the overlap
                                ' in square metres. Example: a 200 sq m object half inside the
                                ' parcel adds 0.5 × 200 = 100.
                                MiDataGis.MiDo(String.Format("Dim tmpObject As Object " &
                                                          " Set Area Units ""sq m"" " &
                                                          "tmpObject={0}.obj " &
                                                          "SELECT Sum(ProportionOverlap({1}.obj, tmpObject)* CartesianArea({2}.obj,""sq m"")) " &
                                                          "FROM {3} " &
                                                          "WHERE {4}.obj INTERSECTS tmpObject " &
                                                          " INTO {5} NOSELECT",
                                                          TempTableFlurstueck, KarteiBl.GetSelectionNameCurrent, KarteiBl.GetSelectionNameCurrent, KarteiBl.GetSelectionNameCurrent, KarteiBl.GetSelectionNameCurrent, TempTableTatsaechlicheNutzungArea))
                            Finally

                                ' Runs even if the select fails, so the MapBasic variable
                                ' tmpObject does not stay declared for the next call.
                                MiDataGis.MiDo("Undim tmpObject")
                            End Try

                        Case IGis.TableType.MsTable
                            Dim srcTbl = DataGis.Table(TempTableFlurstueck)
                            Dim targetTbl = DataGis.Table(KarteiBl.GetSelectionNameCurrent)

                            ' Cross join summed over all parcel/land-use pairs: col1 holds the
                            ' total intersection area, like the MapInfo branch.
                            Dim sqlInsert As String = String.Format("SELECT SUM(a.{0}.STIntersection(b.{1}).STArea()) as col1 FROM {2} a , {3} b",
                                               ColNameSpGeometry, ColNameSpGeometry, srcTbl.NameSql, targetTbl.NameSql)

                            ' The area query is handed over as SQL. Its single column col1 fills
                            ' tmpDevNutzungArea.
                            MixDataGis.CreateTempTable(TempTableFlurstueck, TempTableTatsaechlicheNutzungArea, sqlInsert)

                        Case IGis.TableType.OraTable
                            Dim srcTbl = DataGis.Table(TempTableFlurstueck)
                            Dim targetTbl = DataGis.Table(KarteiBl.GetSelectionNameCurrent)
                            ' 0.005 is passed as the tolerance argument to both SDO_GEOM calls.
                            Dim sqlInsert As String = String.Format("SELECT SUM(SDO_GEOM.SDO_AREA(SDO_GEOM.SDO_INTERSECTION(a.{0}, b.{1}, 0.005), 0.005)) as col1 FROM {2} a , {3} b",
                                               ColNameGeoloc, ColNameGeoloc, srcTbl.NameSql, targetTbl.NameSql)

                            MixDataGis.CreateTempTable(TempTableFlurstueck, TempTableTatsaechlicheNutzungArea, sqlInsert)

                        Case IGis.TableType.PgTable
                            Dim srcTbl = DataGis.Table(TempTableFlurstueck)
                            Dim targetTbl = DataGis.Table(KarteiBl.GetSelectionNameCurrent)
                            ' PostgreSQL folds unquoted identifiers to lower case, so the
                            ' upper-case column name goes through Quote with double-quote marks.
                            Dim sqlInsert As String = String.Format("SELECT SUM(ST_Area(ST_Intersection(a.{0}, b.{1}))) as col1 FROM {2} a , {3} b",
                                               ColNameSpGeometry.Quote("""", """"), ColNameSpGeometry.Quote("""", """"), srcTbl.NameSql, targetTbl.NameSql)

                            MixDataGis.CreateTempTable(TempTableFlurstueck, TempTableTatsaechlicheNutzungArea, sqlInsert)
                    End Select
            End Select
        Catch ex As Exception
            ' Any failure in either dialog is only logged, so the dialog still opens, possibly
            ' with missing temp tables.
            Globals.Info.Protocol.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the temp tables for the dialog that was open. Grundbuch is closed only for MapInfo,
    ''' because only that branch creates it by SELECT INTO; the other types close their GrundbuchAuszug temp table.
    ''' </summary>
    Protected Overrides Sub AfterDialogClosed()
        Try
            ' Without dialog info there is nothing to close.
            If CurrentDialogInfo.IsNull Then Exit Sub
            Select Case CurrentDialogInfo.ID
                Case 1 'Grundbuch-Einsicht
                    If AlkisType = IGis.TableType.MiTable Then DataGis.Table(TblNameGrundbuch).Close() Else DataGis.Table(TblNameGrundbuchAuszug).Close()
                    DataGis.Table(TempTableFlurstueck).Close()
                Case 4
                    ' Closes the area result that BeforeDialogSet built for dialog 4.
                    DataGis.Table(TempTableTatsaechlicheNutzungArea).Close()
            End Select
        Catch ex As Exception
            Globals.Info.Protocol.Write(ex)
        End Try

    End Sub
#End Region


End Class
End Namespace
