Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.DataAccess
Imports CynoDor.Data
Imports CynoDor.Gis
Imports CynoDor.Shared.DBAdapters
Imports CynoDor.Shared.Error
Imports CynoDor.Data.Access
Imports CynoDor.Shared.Diagnostics
Imports CynoDor.Resources.Resources
Imports CynoDor.Developer.PlugIn

Namespace Developer
Partial Public Class KarteiBL
    Implements IKarteiBl

#Region "Members"

    Private _pkName As String
    Private _computerName As String
    Private _dataPosition As Integer
    Private _dialogButtonControlInfo As GcfControlInfo
    Private _printTables As ArrayList

#End Region 'Members

#Region "Properties"

    Public Event DataPositionChanged As DataPositionChangedEventHandler
    Public Event ShowPicture As ShowPictureEventHandler
    Public Event RefreshData As RefreshDataEventHandler
    Public Event SaveInnerDialog As SaveInnerDialogEventHandler
    Public Event SaveOuterDialog As SaveOuterDialogEventHandler
    Public Event CleanUpInnerDialog As CleanUpInnerDialogEventHandler
    Public Event RefreshInnerDialog As RefreshInnerDialogEventHandler
    Public Event AddNewDialogBoxValue As IKarteiBl.AddNewDialogBoxValueEventHandler Implements IKarteiBl.AddNewDialogBoxValue
    Public Event ShowSubDialog As ShowSubDialogEventHandler
    Public Event SetControlReadOnlyEvent As SetControlReadOnlyEventEventHandler
    Public Event SetControlVisibleEvent As SetControlVisibleEventEventHandler
    Public Event SetControlFocusEvent As SetControlFocusEventEventHandler
    Public Event SetDialogTitle As SetDialogTitleEventHandler
    Public Event CloseDialog As CloseDialogEventHandler
    Public Event RunMapBasicAutokartei As RunMapBasicAutokarteiEventHandler
    Public Event AlterTabBoxPageTitleEvent As AlterTabBoxPageTitleEventEventHandler
    Public Event YesOrNoDialog As YesOrNoDialogEventHandler
    Public Event GetLinkInfos As GetLinkInfosEventHandler
    Public Event DataHasChanged As DataHasChangedEventHandler
    Public Event ShowPrimKeyDlg As ShowPrimKeyDlgEventHandler
    Public Event ShowMessage As ShowMessageEventHandler
    Public Event RefreshSubSelection As RefreshSubSelectionEventHandler

    Public Event CheckBoxExecute As IKarteiBl.CheckBoxExecuteEventHandler Implements IKarteiBl.CheckBoxExecute
    Public Event DialogOK As IKarteiBl.DialogOKEventHandler Implements IKarteiBl.DialogOK
    Public Event DisableNoDialogOpenUpdate As IKarteiBl.DisableNoDialogOpenUpdateEventHandler Implements IKarteiBl.DisableNoDialogOpenUpdate
    Public Event NewSubObjectExecute As IKarteiBl.NewSubObjectExecuteEventHandler Implements IKarteiBl.NewSubObjectExecute
    Public Event NewAutoKeyValueSet As IKarteiBl.NewAutoKeyValueSetEventHandler Implements IKarteiBl.NewAutoKeyValueSet
    Public Event AfterDialogDataRefreshed As IKarteiBl.AfterDialogDataRefreshedEventHandler Implements IKarteiBl.AfterDialogDataRefreshed
    Public Event BeforeDialogOpen As IKarteiBl.BeforeDialogOpenEventHandler Implements IKarteiBl.BeforeDialogOpen
    Public Event AfterDialogOpen As IKarteiBl.AfterDialogOpenEventHandler Implements IKarteiBl.AfterDialogOpen
    Public Event AfterDialogSet As IKarteiBl.AfterDialogSetEventHandler Implements IKarteiBl.AfterDialogSet
    Public Event BeforeDialogSet As IKarteiBl.BeforeDialogSetEventHandler Implements IKarteiBl.BeforeDialogSet
    Public Event BeforeObjectDelete As IKarteiBl.BeforeObjectDeleteEventHandler Implements IKarteiBl.BeforeObjectDelete
    Public Event BeforeDataApplied As IKarteiBl.BeforeDataAppliedEventHandler Implements IKarteiBl.BeforeDataApplied
    Public Event AfterDataApplied As IKarteiBl.AfterDataAppliedEventHandler Implements IKarteiBl.AfterDataApplied
    Public Event BeforeSubDataSelectionsCreated As IKarteiBl.BeforeSubDataSelectionsCreatedEventHandler Implements IKarteiBl.BeforeSubDataSelectionsCreated
    Public Event AfterSelectionsCreated As IKarteiBl.AfterSelectionsCreatedEventHandler Implements IKarteiBl.AfterSelectionsCreated
    Public Event AfterSetDataValue As IKarteiBl.AfterSetDataValueEventHandler Implements IKarteiBl.AfterSetDataValue
    Public Event AfterSetTableDataValue As IKarteiBl.AfterSetTableDataValueEventHandler Implements IKarteiBl.AfterSetTableDataValue
    Public Event BeforeSetDataValue As IKarteiBl.BeforeSetDataValueEventHandler Implements IKarteiBl.BeforeSetDataValue
    Public Event BeforeSetTableDataValue As IKarteiBl.BeforeSetTableDataValueEventHandler Implements IKarteiBl.BeforeSetTableDataValue
    Public Event AfterDialogClosed As IKarteiBl.AfterDialogClosedEventHandler Implements IKarteiBl.AfterDialogClosed
    Public Event SpecialButtonExecute As IKarteiBl.SpecialButtonExecuteEventHandler Implements IKarteiBl.SpecialButtonExecute
    Public Event SpecialButtonGetCaption As IKarteiBl.SpecialButtonGetCaptionEventHandler Implements IKarteiBl.SpecialButtonGetCaption
    Public Event SpecialButtonGetEnabled As IKarteiBl.SpecialButtonGetEnabledEventHandler Implements IKarteiBl.SpecialButtonGetEnabled
    Public Event SpecialSelectExecute As IKarteiBl.SpecialSelectExecuteEventHandler Implements IKarteiBl.SpecialSelectExecute
    Public Event SpecialSelectGetNachTab As IKarteiBl.SpecialSelectGetNachTabEventHandler Implements IKarteiBl.SpecialSelectGetNachTab
    Public Event SpecialSelectGetVonTab As IKarteiBl.SpecialSelectGetVonTabEventHandler Implements IKarteiBl.SpecialSelectGetVonTab

    ''' <summary>
    ''' This is the name of the temp table that carries the selection handed down to sub-dialogs. It
    ''' is Friend so other parts of the class can open it by the same name.
    ''' </summary>
    Friend Const TmpSubdlgSelection As String = "tmpSubDlgSelection"
    Private Const TmpObjectSelection As String = "TmpDeveloperSelObj"

#Region "KarteiBL"
    Private _karteiPlugInFactory As PlugInFactory
#End Region 'KarteiBL

#End Region 'Properties

#Region "Constructors"

#End Region 'Constructors

#Region "Methods"
    ''' <summary>
    ''' Kartei BusinessLayer initialisieren.
    ''' </summary>
    ''' <param name="gcfParam">Instanz von GCF, die unverändert bleiben muss</param>
    ''' <param name="gis">GIS-Objekt</param>
    ''' <param name="dlgLevel">0=Haupt-Dlg, &gt;0=Sub-Dlgs</param>
    ''' <param name="dlgId">ID von Dlgtable (wenn 0, DIALOGGR und entsprechender DLG konsultiert)</param>
    ''' <param name="selectedTableName">Die Selektion ausschliessen durch Vorgabe der Tabelle</param>
    ''' <returns>0=nicht in Bearbeitung (benutzter Dlg ist schon offen), 1=fertig initialisiert, -1=Abbruch durch Endbenutzer wegen fehlender Selektion und anderen Info</returns>
    Private Function InitBL(ByVal gcfParam As Gcf, ByVal gis As IGisMain, ByVal dlgLevel As Integer, ByVal dlgId As Long,
                            ByVal selectedTableName As String) As Integer
        Dim selectionRowCount As Integer
        Dim ex As Exception = Nothing
        'Membervariablen setzen
        If gcfParam.IsNull() Then Throw New NullReferenceException((String.Format(ERR_0022, "GCF")))
        If gis.IsNull() Then Throw New NullReferenceException((String.Format(ERR_0022, "GIS")))
        _Gcf = gcfParam
        _MainGIS = gis

        'Init.
        InitApplicationLock()

        'Ab hier critical region.
        SetApplicationLock(True, AppLockSender.InitBL)
        Try
            ' Multi-user map editing rules out the card. The info exception becomes a return value
            ' of 0.
            If Gcf.GetApplicationInfo().MultiUserMapEdit Then
                Throw New InfoException(WRN_0005)
            End If
            ' A negative level is treated as the main dialog.
            If dlgLevel < 0 Then dlgLevel = 0
            'Dlg-Tiefe. 0=Haupt-Dlg, >0=Sub-Dlgs
            DialogLevel = dlgLevel
            KarteiPlugInFactory.InitializePlugIn(Gcf.GetApplicationInfo().PlugIn)
            'Event before open kartei
            Dim cancel As Boolean = False
            ' If cancel comes back True, opening stops with 0, the same result as a dialog that is
            ' already open.
            RaiseEvent BeforeDialogOpen(cancel)
            If cancel Then Return 0

            ' subSelExists needs both the open temp table and a table name from the caller. A
            ' sub-card opened on its own therefore falls back to the main GIS selection.
            ApplicationInfoDev.GetInfo.Debug.Write("BEFORE subSelExists", "KarteiBL InitBL")
            '17.10.2007
            'Wenn eine temp. Selection für die Sub-Dialoge existiert, dann ist diese zu prüfen
            'und weiter zu verwenden. Beim Haupt-Dlg hingegen ist die Haupt-Selection weiter einzubinden.
            '18.01.2009
            'Darüber hinaus muss dafür gesorgt werden, dass die Zugehörigen Objektselections aufgelöst
            'werden, bevor weitergearbeitet wird.
            'Da Sub-Kartei auch alleine aufgerufen werden kann ist zu prüfen ob GIS-Selektion vorhanden ist,
            'dann wird aber die Haupt-Selektion verwendet.
            Dim subSelExists As Boolean = DataGis.Table(TmpSubdlgSelection).Open AndAlso selectedTableName.IsNotNull()
            ApplicationInfoDev.GetInfo.Debug.Write("AFTER subSelExists", "KarteiBL InitBL")

            'Dann müssen die Selections geprüft werden
            If Not subSelExists Then
                ' The count is kept because the copy path further down passes it to
                ' AskForCopyNewObject.
                selectionRowCount = DataGis.Selection.RowCount
                ' With an empty selection, dialog 1 is used. A read-only card, or one without
                ' CopyNewObject, ends with WRN_0006 and returns 0. If the user declines to create
                ' an object, the result is -1.
                If selectionRowCount = 0 Then
                    DlgInfo = Gcf.GetDialogInfo(1)
                    If Not IsReadOnly Then
                        If Gcf.GetApplicationInfo().CopyNewObject Then
                            If Not AskForCreateNewObject(DlgInfo.Tabelle) Then
                                DlgInfo = Nothing
                            Else
                                'Der Vorgang, wenn Fehlschlag beim Hinzufügen durch Benutzer abgebrochen wird, nicht mit Trans. vorgehen ... 
                                DataGis.Table(DlgInfo.Tabelle).Rows.Add(True)
                            End If
                            ' DlgInfo is Nothing here only when the user declined to create the
                            ' object.
                            If DlgInfo.IsNull() Then Return -1
                        Else
                            Throw New InfoException(WRN_0006)
                        End If
                    Else
                        Throw New InfoException(WRN_0006)
                    End If
                End If
                ' Without a sub-selection, the table name passed in is replaced by the selection's
                ' base table.
                selectedTableName = DataGis.Selection.BaseTableName
            End If

            ' A dlgId of 0 means the dialog is looked up through the graphic table. Any other
            ' value must name an existing definition, otherwise WRN_0009 is raised.
            If dlgId = 0 Then
                'Dialog, mit DIALOGGR suchen ...
                If Not subSelExists Then DlgInfo = Gcf.GetDialogInfoByGrafikTable(selectedTableName)

                ' With a sub-selection, DlgInfo keeps whatever value it already had. The condition
                ' lookup against TmpSubdlgSelection runs only when DlgInfo is still unset.
                If DlgInfo.IsNull Then
                    DlgInfo = Gcf.GetDialogInfoWithCondition(selectedTableName, TmpSubdlgSelection)
                    If DlgInfo.IsNull Then
                        'Info, Neuer Entry nur vorhanden in Objektgestaltung-Kartei ...
                        If Gcf.GetApplicationInfo().ObjektgestaltungKartei Then
                            ' This 500 result is outside the documented 0, 1 and -1, so callers
                            ' have to handle it separately. It is returned only when no dialog
                            ' definition matches and ObjektgestaltungKartei is on. The Finally
                            ' block still releases the lock.
                            Return 500
                        Else
                            'Wird keine Grafik-Tabelle gefunden, dann hat das Dlg auch keine Information
                            'wo die Objekte platziert werden können. Einziger Ort also: Bei Tabelle Ersten-Platz!
                            DlgInfo = Gcf.GetDialogInfo(1)
                            If Not IsReadOnly Then
                                If Gcf.GetApplicationInfo().CopyNewObject Then
                                    'Dann wird mit Kopie-Operation versucht, das Element einzufügen ...
                                    If Not AskForCopyNewObject(selectedTableName, selectionRowCount, DlgInfo.Tabelle) Then
                                        DlgInfo = Nothing
                                    Else
                                        'Ist hier OK
                                        'Muss aber nur dann durchgeführt werden wenn beim Aufruf der Map und dem Öffnen
                                        'der Kartei das GIS in der Karte einen Punkt (kein Objekt selektiert) ablegt ...
                                        DataGis.Selection.CopyObjectIntoTable(DlgInfo.Tabelle, True)
                                        ' The base table is read again after the copy, so the
                                        ' table comparison below checks the table the object was
                                        ' copied into.
                                        selectedTableName = DataGis.Selection.BaseTableName
                                        ' This runs here as well as after CheckData because
                                        ' AutoStyle needs ObjektgestaltungBL before the new object
                                        ' is styled.
                                        InitObjektgestaltungBL()
                                        'Per AutoStyle einsetzen in der entsprechenden Tabelle, damit neuerstellte Objekte bereits als solche erkennbar sind ...
                                        If ObjektgestaltungBL.IsNotNull() Then ObjektgestaltungBL.SetAutoStyle(DlgInfo.AutoStyleSpalte,
                                                                                                                selectedTableName, DlgInfo.Tabelle)
                                    End If
                                    If DlgInfo.IsNull Then Return -1
                                End If
                            Else
                                'Lesezugriff hat keinen Einfluss auf Entry, wenn keine Grafikbezug existiert
                                Throw New WarningException(String.Format(WRN_0007, selectedTableName.ToUpper(), Gcf.FileName))
                            End If
                        End If
                    End If
                Else
                    'Dialog mit Grafiktable, Pkname von Grafiktable und Grafiktable -Daten preparieren ...
                    If PrepareMainSelectionFromGrafikTab() Then
                        If DataGis.Table(TmpSubdlgSelection).Open Then
                            'Preparierung erfolgreich
                            selectedTableName = DlgInfo.Tabelle
                            subSelExists = True
                        Else
                            ' Preparation reported success, but if the temp selection table did
                            ' not open there is nothing to edit.
                            Throw New WarningException(String.Format(WRN_0008, DlgInfo.Grafiktabelle, DlgInfo.Tabelle))
                        End If
                    Else
                        ' A failed preparation is treated like a user abort.
                        Return -1
                    End If
                End If
            Else
                DlgInfo = Gcf.GetDialogInfo(dlgId)
                If DlgInfo.IsNull Then Throw New WarningException(String.Format(WRN_0009, dlgId, Gcf.FileName))
            End If

            ' --> Vergleich der tabelle in der Dlgtable mit dem Eintrag in DIALOGGR suchen ...
            If (Not selectedTableName.Trim().IsEqual(DlgInfo.Tabelle.Trim(), True)) Then
                ' Any mismatch between the selected table and the dialog's table ends as an info
                ' message, and InitBL returns 0.
                Throw New InfoException(String.Format(WRN_0010, DlgInfo.Tabelle.ToUpper()))
            End If

            'Sicherstellen, dass identische Tabelle geprüft wird.
            Try
                ApplicationInfoDev.GetInfo.Debug.Write("BEFORE CheckData", "KarteiBL InitBL")
                ' CheckData only forwards the result of CheckPrimaryKey, and that result is not
                ' used here.
                CheckData(subSelExists)
                ApplicationInfoDev.GetInfo.Debug.Write("AFTER CheckData", "KarteiBL InitBL")

                'Prüfen, sichten ob die Mainselection ein Objekt enthält, wenn nicht exception fliegen.
                'alternativ muss hier dafür gesorgt werden dass ein Entry möglich wird.
                If Not subSelExists Then GetMainDialog()
                ' The dialog's setting applies only while the init steps below run. It is set back
                ' to False once InitData has succeeded.
                NoDialogOpenUpdate = DlgInfo.NoDialogOpenUpdate

                'Initialisierung Objektgestaltung-BusinessLayer (optional) ...
                InitObjektgestaltungBL()

                'Initialisierung History-BusinessLayer ...
                InitHistoryBL()

                'Initialisierung UpdateFunctionsBL (Updatefunktionen aus dlg_d)
                UpdateFunctionsBL = New UpdateFunctionsBL(Me)

                'MultiEditorBoxBL initialisieren (optional)
                InitMultiEditorBoxBL()

                'Nun die Daten initialisieren, selectieren, übertragen und am Schluss die Controls enablen
                InitData(subSelExists)
                NoDialogOpenUpdate = False
                Return 1
            Catch ex2 As Exception
                ' Errors from CleanUp are swallowed so that the original exception is the one
                ' rethrown.
                Try
                    'Transaktion abschliessen wenn Fehler wieder ins Immediate zurückstuft.
                    CleanUp()
                Catch exIgnore As Exception
                End Try
                ' The rethrow is caught by the outer Catch, so it also ends as a return value of
                ' 0.
                Throw
            End Try
        Catch ex1 As Exception
            ' Every failure below lands here, including rethrows from the inner Catch, and the
            ' caller sees 0 rather than an exception. The exception is kept in ex so the Finally
            ' block can hand it to the lock release.
            ex = ex1
            'Nur als Info anzeigen. Entspricht nicht einem Fehler und rechtfertigt kein Exception-Handler.
            'Exception nicht behandeln => Kartei nicht geladen, keine Aktion => OK
            Return 0
        Finally
            'Falls InitBL() von Ini-Base aufgerufen wird, nicht abbauen, falls kein Fehler vorliegt ...
            If Not _AppLockBase OrElse Not ex.IsNull Then
                If ex.IsNull Then
                    SetApplicationLock(False, AppLockSender.InitBL)
                Else
                    SetApplicationLock(False, AppLockSender.InitBL, ex)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Hauptprozedur: Identität der Daten prüfen und entscheiden ob der Dlg geöffnet oder neu auf
    ''' den Bildschirm befördert werden soll.
    ''' </summary>
    ''' <param name="subSelExists">Es wurde eine Subselection übergeben.</param>
    Private Function CheckData(ByVal subSelExists As Boolean) As String

        'Key festlegen, Wert zurückgeben
        Return CheckPrimaryKey(subSelExists)
    End Function

#End Region 'Methods

End Class
End Namespace
