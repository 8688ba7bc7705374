' Computes ALKIS data for two dialogs, using the backend type of the Flurstücke table to choose
' the queries. Before dialog 1 it builds a Grundbuch result filtered by the index1 of the current
' selection's first row, plus a parcel temp table holding the selection rows with that index1.
' Before dialog 4 it sums, with one query per backend, the area where that parcel table and the
' current selection intersect, and writes it to a one-row temp table. AfterDialogClosed closes
' these tables again. Errors in either step are written to the protocol and not rethrown.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Extensions
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Gis.Mix

Namespace Developer.PlugIn.Alkis
Public Class AlkisPlugin
    Inherits Contracts.BasePlugIn

    ''' <summary>
    ''' Created for dialog 1 and used again as the parcel geometry source for dialog 4.
    ''' </summary>
    Const TempTableFlurstueck = "tmpDevFlurstück"
    Const TempTableTatsaechlicheNutzungArea = "tmpDevNutzungArea"

    Const TblNameFlurstück = "Flurstücke"
    Const TblNameGrundbuch = "Grundbuch"
    Const TblNameGrundbuchAuszug = "GrundbuchAuszug"
    Const TblNameNamensnummer = "Namensnummer"

    Const ColNameIndex1 = "index1"
    Const ColNameSpGeometry = "SP_GEOMETRY"
    ''' <summary>
    ''' Oracle queries use this geometry column; SQL Server and Postgres use SP_GEOMETRY.
    ''' </summary>
    Const ColNameGeoloc = "GEOLOC"

#Region "Member"

    Private ReadOnly Property MiDataGis As Gis.MapInfo.Data
        Get
            Return DataGis.ToMIDataGis
        End Get
    End Property

    Private ReadOnly Property MixDataGis As Gis.Mix.Data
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
    ''' The table type of Flurstücke decides which backend branch runs, in both the before and after
    ''' handlers.
    ''' </summary>
    Private ReadOnly Property AlkisType As IGis.TableType
        Get
            Return Me.DataGis.Table(TblNameFlurstück).TableType
        End Get
    End Property

#End Region

#Region "Beforeset"

    ''' <summary>
    ''' Die Auswertung ist je nach Dialog/Register-Page unterschiedlich!
    ''' </summary>
    Protected Overrides Sub BeforeDialogSet()

        Try
            'Bei Alkis einen erstmal kompletten Index lesen und Dim Tmp als Temptabelle anlegen

            Select Case Me.CurrentDialogInfo.Id
                Case 1 'GemarkungsFlurstückAllg
                    ' Row 0 only: the first selected record supplies the index1 filter value.
                    Dim fStt = CStr(Me.DataGis.Table(KarteiBl.GetSelectionNameCurrent()).GetRawValue(ColNameIndex1, 0))

                    Select Case Me.AlkisType

                        Case IGis.TableType.LOCAL_MAPINFO 'Open ALKIS
                            'Es muss eine neue Buchung Table angelegt werden
                            Dim nameComment = "Beschreibung"
                            ' Namensnummer tables come with either of two comment column names,
                            ' and the query selects whichever one exists.
                            If Not Me.MiDataGis.Table(TblNameNamensnummer).Column(nameComment).Exists Then
                                nameComment = "Rechtsgemeinschaft_Beschreibung"
                            End If

                            Dim selectTableBuchung As String = "Buchung.BuchungsblattNr, Buchung.Buchungsbezirk, Buchung.Buchungsart, Buchung.LfdNr_Buchungsblatt, Buchung.AufteilungsplanNr, Buchung.Sondereigentum, Buchung.Buchungstext, Buchung.Buchungsumfang, Buchung.Anteil_Buchungsblatt"
                            Dim selectTableNamensnummer As String = $"{TblNameNamensnummer}.LfdNr_Person, {TblNameNamensnummer}.Anteil_Person, {TblNameNamensnummer}.Rechtsgemeinschaft, {TblNameNamensnummer}.{nameComment}, {TblNameNamensnummer}.Eigentümerart, {TblNameNamensnummer}.PersonenID"

                            ' MapBasic join of Buchung and Namensnummer on index0, filtered by
                            ' index1, written into the Grundbuch table; HandleQuotes prepares fStt
                            ' for use as a literal.
                            Dim cmd = $"SELECT {selectTableBuchung}, {selectTableNamensnummer} FROM Buchung, Namensnummer WHERE Buchung.index0 = Namensnummer.index0 AND Buchung.index1={Me.MiDataGis.HandleQuotes(fStt)} ORDER BY index0 INTO {TblNameGrundbuch} NOSELECT"
                            Me.MiDataGis.Mido(cmd)

                        Case Else
                            ' For non-MapInfo types Grundbuch already exists, so only its rows
                            ' with this index1 are copied into GrundbuchAuszug.
                            Me.MixDataGis.CreateTempTable(TblNameGrundbuch, TblNameGrundbuchAuszug, ColNameIndex1, fStt, True)
                    End Select

                    Me.DataGis.CreateTempTable(KarteiBl.GetSelectionNameCurrent(), TempTableFlurstueck, ColNameIndex1, fStt, True)

                Case 4
                    Select Case Me.AlkisType

                        Case IGis.TableType.LOCAL_MAPINFO
                            Try
                                ' Moves the cursor to the first parcel row, so tmpObject below
                                ' takes that row's geometry.
                                Me.MiDataGis.Mido($"Fetch First FROM {TempTableFlurstueck}")
                                Me.MiDataGis.SetTableBounds(KarteiBl.GetSelectionNameCurrent())
                                ' For each selection object that intersects the parcel, the
                                ' overlap proportion times its area in square metres is summed.
                                ' Example: an object of 200 sq m lying half inside the parcel adds
                                ' 0.5*200 = 100.
                                Me.MiDataGis.Mido([String].Format("Dim tmpObject As Object " + " Set Area Units ""sq m""" + " tmpObject={0}.obj" +
                                    " SELECT Sum(ProportionOverlap({1}.obj, tmpObject)* CartesianArea({2}.obj,""sq m"")) FROM {3} WHERE {4}.obj INTERSECTS tmpObject " +
                                    " INTO {5} NOSELECT", New String() {TempTableFlurstueck, KarteiBl.GetSelectionNameCurrent(), KarteiBl.GetSelectionNameCurrent(),
                                    KarteiBl.GetSelectionNameCurrent(), KarteiBl.GetSelectionNameCurrent(),
                                    TempTableTatsaechlicheNutzungArea}))
                            Finally
                                ' In Finally, so the MapBasic variable is released even when the
                                ' query fails and does not stay declared for the next call.
                                Me.MiDataGis.Mido("Undim tmpObject")
                            End Try

                        Case IGis.TableType.LOCAL_MIX 'MIX SQL Server
                            Dim miTmp As IGisData.ITable = Me.DataGis.Table(TempTableFlurstueck)
                            Dim mbl As IGisData.ITable = Me.DataGis.Table(KarteiBl.GetSelectionNameCurrent)
                            ' Cross join summed over all pairs. The single row holds the total
                            ' intersection area, like the MapInfo branch.
                            Dim strSql As String = $"SELECT SUM(a.{ColNameSpGeometry}.STIntersection(b.{ColNameSpGeometry}).STArea()) as col1 FROM {miTmp.NameSql} a , {mbl.NameSql} b"
                            Me.MixDataGis.CreateTempTable(TempTableFlurstueck, TempTableTatsaechlicheNutzungArea, strSql)

                        Case IGis.TableType.LOCAL_MIX_ORACLE 'MIX Oracle
                            Dim miTmp As IGisData.ITable = Me.DataGis.Table(TempTableFlurstueck)
                            Dim mbl As IGisData.ITable = Me.DataGis.Table(KarteiBl.GetSelectionNameCurrent)
                            ' The 0.005 passed to SDO_INTERSECTION and SDO_AREA is the tolerance
                            ' argument of these Oracle functions.
                            Dim strSql = $"SELECT SUM(SDO_GEOM.SDO_AREA(SDO_GEOM.SDO_INTERSECTION(a.{ColNameGeoloc}, b.{ColNameGeoloc}, 0.005), 0.005)) as col1 FROM {miTmp.NameSql} a , {mbl.NameSql} b"
                            Me.MixDataGis.CreateTempTable(TempTableFlurstueck, TempTableTatsaechlicheNutzungArea, strSql)

                        Case IGis.TableType.LOCAL_MIX_POSTGRES 'Mix Postgres
                            Dim miTmp As IGisData.ITable = Me.DataGis.Table(TempTableFlurstueck)
                            Dim mbl As IGisData.ITable = Me.DataGis.Table(KarteiBl.GetSelectionNameCurrent)
                            ' Postgres folds unquoted identifiers to lower case, so the upper-case
                            ' column name goes through Quote with double-quote delimiters.
                            Dim strSql = $"SELECT SUM(ST_Area(ST_Intersection(a.{ColNameSpGeometry.Quote("""", """")}, b.{ColNameSpGeometry.Quote("""", """")}))) as col1 FROM {miTmp.NameSql} a , {mbl.NameSql} b"
                            Me.MixDataGis.CreateTempTable(TempTableFlurstueck, TempTableTatsaechlicheNutzungArea, strSql)
                    End Select

            End Select

        Catch ex As Exception
            ' Logged only, so a failed query leaves the dialog without its temp table.
            ApplicationInfoDev.GetInfo.Protocol.Write(ex)
        End Try

    End Sub

#End Region

#Region "Afterset"

    Protected Overrides Sub AfterDialogClosed()
        Try
            ' Without dialog info there is nothing to close.
            If CurrentDialogInfo.IsNull Then Return
            Select Case Me.CurrentDialogInfo.Id
                Case 1
                    ' Grundbuch was created by a query only in the MapInfo case. For the other
                    ' types it stays open and the temporary GrundbuchAuszug is closed.
                    If AlkisType = IGis.TableType.LOCAL_MAPINFO Then
                        DataGis.Table(TblNameGrundbuch).Close()
                    Else
                        DataGis.Table(TblNameGrundbuchAuszug).Close()
                    End If
                    ' Dialog 1 also closes the parcel table it created, whatever the backend.
                    Me.DataGis.Table(TempTableFlurstueck).Close()

                Case 4
                    ' Dialog 4 closes only its area table.
                    Me.DataGis.Table(TempTableTatsaechlicheNutzungArea).Close()

            End Select
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Protocol.Write(ex)
        End Try
    End Sub
#End Region

End Class

End Namespace
