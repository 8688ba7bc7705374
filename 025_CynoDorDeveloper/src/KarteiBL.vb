Imports CynoDor.Contracts.Developer.Shared

Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Project.Management.Shared
Imports CynoDor.Data
Imports CynoDor.Developer.PlugIn
Imports CynoDor.Gis
Imports CynoDor.Extensions
Imports CynoDor.Models.FunctionInfo
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Project.ManagementData.Kanal
Imports CynoDor.Project.ManagementData.Kanal.GeoDatenRenovierung
Imports CynoDor.Shared
Imports CynoDor.Shared.Constants
Imports CynoDor.Shared.Error
Imports CynoDor.Developer.PlugIn.Shared
Imports CynoDor.Project.ManagementData.Config.Helpers.InternalObjectHelper
Imports CynoDor.Project.ManagementData.Kanal.GeoDatenAnlagen
Imports CynoDor.Project.ManagementData.Kanal.GeoDatenIS
Imports CynoDor.Project.ManagementData.Kanal.GeoDatenSonderbauwerken

Partial Public Class KarteiBL : Implements IKarteiBl

    Private _pkName As String

    Public Event DataPositionChanged(ByVal datapos As Integer, ByVal objectchanged As Boolean)


    Public Event ShowPicture(ByVal caption As String, ByVal filename As String, ByVal linkData As LinkDesc)

    Public Event RefreshData()
    Public Event SaveInnerDialog()
    Public Event SaveOuterDialog()
    Public Event CleanUpInnerDialog()
    Public Event RefreshInnerDialog()
    Public Event AddNewDialogBoxValue(ByVal DBV As DialogBoxValue) Implements IKarteiBl.AddNewDialogBoxValue
    Public Event ShowSubDialog(ByVal subDlgInfo As GcfDialogInfo)

    Public Event SetControlReadOnlyEvent(ByVal ctrlName As String, ByVal [readOnly] As Boolean)
    Public Event SetControlVisibleEvent(ByVal ctrlName As String, ByVal visible As Boolean)
    Public Event SetControlFocusEvent(ByVal ctrlName As String, ByVal focus As Boolean)

    Public Event SetDialogTitle(ByVal text As String)
    Public Event CloseDialog()

    Public Event RunMapBasicAutokartei(structureName As String)
    Public Event AlterTabBoxPageTitleEvent(pageIndex As Integer, textA As String, textB As String, highLight As Boolean)


    Public Event YesOrNoDialog(caption As String, yesText As String, noText As String, msg As String, answer As Boolean)

    Public Event GetLinkInfos()

    Public Event DataHasChanged()

    Public Event ShowPrimKeyDlg(dlgInfo As GcfDialogInfo, selection As GSelection, ByVal isPKLegend As Boolean)
    Public Event ShowMessage(msg As String, caption As String, bPositive As Boolean)

    Public Event RefreshSubSelection()
    ''' <summary>
    ''' The name of the temporary table whose presence marks a subdialog selection.
    ''' </summary>
    Friend Const TmpSubdlgSelection As String = "tmpSubDlgSelection"

    Private Const TmpObjectSelection As String = "TmpDeveloperSelObj"


#Region "Init-Funktionen"

    Private Function InitBL(ByVal gcfParam As Gcf, ByVal gis As IGisMain, ByVal dlgLevel As Integer, ByVal dlgId As Long, selectedTableName As String) As Integer

        Dim nr As Integer
        Dim anzahl As Integer
        Dim subSelExists As Boolean
        Dim initErrmsg As Exception = Nothing

        ' These checks run before the lock is taken and outside the Try, so they are the only
        ' errors that reach the caller as exceptions.
        If IsNull(gcfParam) Then
            Throw New NullReferenceException(String.Format(Resources.Resources.ERR_0022, "GCF"))
        End If
        If IsNull(gis) Then
            Throw New NullReferenceException(String.Format(Resources.Resources.ERR_0022, "GIS"))
        End If

        _Gcf = gcfParam
        _MainGIS = gis
        InitApplicationLock()
        ' The lock is set before the Try so the Finally block always releases it, whatever path
        ' leaves the function.
        SetApplicationLock(True, AppLockSender.InitBL)

        Try  ' Init-Funkion fehlerbehandeln: bei Fehler alles zurücksetzen und Fehler nach oben weiterleiten

            ' Map editing by several users blocks the dialog. The InfoException is caught below,
            ' so the call returns 0.
            If Gcf.GetApplicationInfo().MultiUserMapEdit Then
                Throw New InfoException(Resources.Resources.WRN_0005)
            End If

            ' Negative levels are treated as level 0.
            If dlgLevel < 0 Then
                dlgLevel = 0
            End If

            DialogLevel = dlgLevel

            KarteiPlugInFactory.InitializePlugIn(Gcf.GetApplicationInfo().PlugIn)

            Dim fin As Boolean = False
            ' A handler can cancel the opening by setting fin. The call then returns 0, the
            ' default of nr, the same value as the error path.
            RaiseEvent BeforeDialogOpen(fin)
            If fin Then
                Return nr
            End If

            Globals.Info.Debug.Write("BEFORE subSelExists", "KarteiBL InitBL")
            ' A subselection only counts when the temporary table exists and a table name was
            ' passed in. Otherwise the map selection drives the dialog.
            subSelExists = IsNotNull(CynoDor.Extensions.GisExtensions.ToMiDataGis(DataGis).MiCommonGis.GetTable(TmpSubdlgSelection, False)) AndAlso IsNotNull(selectedTableName)
            Globals.Info.Debug.Write("AFTER subSelExists", "KarteiBL InitBL")

            If Not subSelExists Then

                'Anzahl der selektierten Objekte bestimmen
                anzahl = DataGis.Selection.RowCount
                'Test ob selektierte Objekte vorhanden sind
                If anzahl = 0 Then
                    'Den Haupt-Dialog immer mit dem ersten Eintrag in der dlgInfo-Tabelle öffnen
                    DlgInfo = Gcf.GetDialogInfo(1)

                    ' With nothing selected, a new object is created only when the dialog is not
                    ' read-only and CopyNewObject is on. Every other case ends in an
                    ' InfoException.
                    If Not IsReadOnly Then
                        'Test ob ein neues Objekt erstellt werden soll, wenn nicht wird abgebrochen
                        If Gcf.GetApplicationInfo().CopyNewObject Then
                            If Not AskForCreateNewObject(DlgInfo.Tabelle) Then
                                DlgInfo = Nothing
                            Else ' user has chosen to create new object !
                                ' The new row is added to the dialog table. The selection base
                                ' table read just below is then used as the table name.
                                DataGis.Table(DlgInfo.Tabelle).Rows.Add(True)

                            End If

                            If IsNull(DlgInfo) Then
                                ' -1 means the user declined. This is distinct from 0 (error) and
                                ' 1 (opened).
                                Return -1
                            End If
                        Else
                            Throw New InfoException(Resources.Resources.WRN_0006)
                        End If
                    Else
                        Throw New InfoException(Resources.Resources.WRN_0006)
                    End If

                End If

                'das logisch/richtige wäre der "TatsaechlicheVorgangsTab". denn - es handelt sich hier um einen MainDialog
                selectedTableName = DataGis.Selection.BaseTableName

            End If

            ' A dlgId of 0 means the dialog is looked up from the table name. Any other value must
            ' name an existing dialog, or a WarningException follows.
            If dlgId = 0 Then


                ' if not subselection then ...
                If Not subSelExists Then
                    ' In the subselection case this lookup is skipped, so DlgInfo keeps the value
                    ' it already had.
                    DlgInfo = Gcf.GetDialogInfoByGrafikTable(selectedTableName)
                End If

                If (IsNull(DlgInfo)) Then
                    DlgInfo = Gcf.GetDialogInfoWithCondition(selectedTableName, TmpSubdlgSelection)

                    If IsNull(DlgInfo) Then
                        'Falls kein dialogInfo gefunden wurde kann es sich um eine Erstellung eines Neuen Objektes handeln, oder das Vorliegen eines falschen Grafikobjektes
                        ' das Subdlg ist für das selektierte Objekt eventuell nicht zuständig.

                        'daher kein Fehler wenn gar nichts gefunden wurde, sondern Aufruf der neuen Objektgestaltung
                        If Gcf.GetApplicationInfo().ObjektgestaltungKartei Then
                            ' 500 hands over to object styling instead of opening a dialog.
                            ' CleanUp is not run, but the Finally still releases the lock.
                            nr = 500
                            Return nr
                        End If


                        DlgInfo = Gcf.GetDialogInfo(1)

                        '## in vorgängen kein new object erst abfragen   
                        If Not IsReadOnly Then

                            'Test ob ein neues Objekt erstellt werden soll, wenn nicht wird abgebrochen 
                            If Gcf.GetApplicationInfo().CopyNewObject Then
                                ' anzahl is only counted in the non-subselection path. After a
                                ' subselection it is still 0 here.
                                If Not AskForCopyNewObject(selectedTableName, anzahl, DlgInfo.Tabelle) Then
                                    DlgInfo = Nothing
                                Else 'Die Kopieraktion durchführen
                                    ' After the copy, the selection points at the copied object,
                                    ' so its base table replaces the name used for auto-styling.
                                    DataGis.Selection.CopyObjectIntoTable(DlgInfo.Tabelle, True)
                                    'DataGis.Selection temptable sel is the base table...
                                    selectedTableName = DataGis.Selection.BaseTableName

                                    InitObjektgestaltungBL()
                                    If IsNotNull(ObjektgestaltungBL) Then
                                        ObjektgestaltungBL.SetAutoStyle(DlgInfo.AutoStyleSpalte, selectedTableName, DlgInfo.Tabelle)
                                    End If

                                End If
                                If IsNull(DlgInfo) Then
                                    Return -1
                                End If
                            End If


                        Else ' In readonly soll KEIN NEUES OBJEKT dlginfo aufgerufen werden...
                            Throw New WarningException(String.Format(Resources.Resources.WRN_0007,
                                                                      selectedTableName.ToUpper(), Gcf.FileName))
                        End If
                    End If
                Else
                    'Vorbereitung des Subselbereichs beim Aufruf eines A-Dlg
                    If Not PrepareMainSelectionFromGrafikTab() Then
                        Return -1
                    End If

                    If (DataGis.Table(TmpSubdlgSelection).Open) Then
                        selectedTableName = DlgInfo.Tabelle

                        subSelExists = True
                    Else
                        Throw New WarningException(
                            String.Format(Resources.Resources.WRN_0008, DlgInfo.Grafiktabelle, DlgInfo.Tabelle))
                    End If
                End If


            Else
                DlgInfo = Gcf.GetDialogInfo(dlgId)
                If IsNull(DlgInfo) Then
                    Throw New WarningException(String.Format(Resources.Resources.WRN_0009, dlgId, Gcf.FileName))
                End If
            End If

            ' The comparison is trimmed and ignores case. Any other mismatch between the selected
            ' table and the dialog table stops the opening.
            If (Not CStr(selectedTableName.Trim()).IsEqual(DlgInfo.Tabelle.Trim(), True)) Then
                Throw New InfoException(String.Format(Resources.Resources.WRN_0010, DlgInfo.Tabelle.ToUpper()))
            End If

            ' Only errors from CheckData onward trigger CleanUp. Earlier errors leave nothing to
            ' reset but the lock.
            Try   ' Datenbank-Fehlerbehandeln: bei Fehler alles zurücksetzen und Fehler nach oben weiterleiten
                Globals.Info.Debug.Write("BEFORE CheckData", "KarteiBL InitBL")
                CheckData(subSelExists)
                Globals.Info.Debug.Write("AFTER CheckData", "KarteiBL InitBL")


                If Not subSelExists Then
                    GetMainDialog()
                End If

                ' The dialog's NoDialogOpenUpdate setting is applied only while the data loads. It
                ' is reset to False once InitData succeeds.
                NoDialogOpenUpdate = DlgInfo.NoDialogOpenUpdate

                InitObjektgestaltungBL()
                InitHistoryBL()
                UpdateFunctionsBL = New UpdateFunctionsBL(Me)
                InitMultiEditorBoxBL()

                InitData(subSelExists)

                NoDialogOpenUpdate = False
                Return 1

            Catch ex As Exception
                Try
                    CleanUp()
                Catch
                    ' bei Fehlern in CleanUp ignorieren (sollte auch nicht sein können, da in CleanUp schon alle Errors abgefangen werden)
                End Try
                ' The rethrow is caught by the outer Catch and turned into a return value of 0.
                Throw
            End Try

        Catch ex2 As Exception
            ' Every exception from inside the Try ends here, so the caller sees 0, not an
            ' exception.
            initErrmsg = ex2
            Return 0
        Finally
            ' The lock stays held when _AppLockBase is set. Otherwise it is released, and any
            ' caught exception is passed along so the lock handler can report it.
            If Not _AppLockBase Then  ' AppLock beenden; Ausnahme: für "Muss-Sperre" BZW. auch die GAnzen Pläne 
                If IsNull(initErrmsg) Then
                    SetApplicationLock(False, AppLockSender.InitBL)
                Else
                    SetApplicationLock(False, AppLockSender.InitBL, initErrmsg)
                End If
            End If
        End Try

    End Function


#End Region

#Region "Hauptdatenbank sperren"

    ''' <summary>
    ''' Haupt- und Sdlg sperren
    ''' </summary>
    Private Function CheckData(subSelExists As Boolean) As String
        ' The key check result is returned, but InitBL discards it.
        Return CheckPrimaryKey(subSelExists)
    End Function

#End Region

#Region "PlugIn"
    Private _karteiPlugInFactory As PlugInFactory
#End Region

    Private _computerName As String

    Private _dataPosition As Integer

    Public Event CheckBoxExecute(dialogInfo As GcfDialogInfo, selection As GSelection) Implements IKarteiBl.CheckBoxExecute

    Public Event DialogOK(SelectionTableName As String, DlgInfo As GcfDialogInfo) Implements IKarteiBl.DialogOK

    Public Event DisableNoDialogOpenUpdate(dlgInfo As GcfDialogInfo) Implements IKarteiBl.DisableNoDialogOpenUpdate

    Friend Event NewSubObjectExecute(dlginfo As GcfDialogInfo, control As GcfControlInfo, selectionTableName As String, selection As GSelection) Implements IKarteiBl.NewSubObjectExecute

    Friend Event NewAutoKeyValueSet(dlginfo As GcfDialogInfo) Implements IKarteiBl.NewAutoKeyValueSet

    Public Event AfterDialogDataRefreshed() Implements IKarteiBl.AfterDialogDataRefreshed

    ''' <summary>
    ''' fin is ByRef so a handler can stop the dialog from opening.
    ''' </summary>
    Public Event BeforeDialogOpen(ByRef fin As Boolean) Implements IKarteiBl.BeforeDialogOpen
    Public Event AfterDialogOpen(dialogPos As Integer) Implements IKarteiBl.AfterDialogOpen
    Public Event AfterDialogSet(dialogPos As Integer) Implements IKarteiBl.AfterDialogSet
    Public Event BeforeDialogSet(dialogPos As Integer) Implements IKarteiBl.BeforeDialogSet
    Public Event BeforeObjectDelete(dlginfo As GcfDialogInfo, selTableName As String) Implements IKarteiBl.BeforeObjectDelete
    Public Event BeforeDataApplied(dialogPos As Integer, ByVal NowToFromDatabase As Boolean) Implements IKarteiBl.BeforeDataApplied
    Public Event AfterDataApplied(addLink As Boolean, newDataPos As Integer) Implements IKarteiBl.AfterDataApplied
    ''' <summary>
    ''' selectSubtable is ByRef, so handlers can change whether subtables are selected.
    ''' </summary>
    Public Event BeforeSubDataSelectionsCreated(ByRef selectSubtable As Boolean) Implements IKarteiBl.BeforeSubDataSelectionsCreated
    ''' <summary>
    ''' triggerReloadFromDB is ByRef, so handlers can request a reload from the database.
    ''' </summary>
    Public Event AfterSelectionsCreated(ByRef triggerReloadFromDB As Boolean) Implements IKarteiBl.AfterSelectionsCreated
    Friend Event AfterSetDataValue(dialogPos As Integer, ByVal ctr As IControlBL, dataValue As Object) Implements IKarteiBl.AfterSetDataValue
    Friend Event AfterSetTableDataValue(dialogPos As Integer, ByVal ctr As IControlBL, dataValue As Object) Implements IKarteiBl.AfterSetTableDataValue
    Public Event BeforeSetDataValue(dialogPos As Integer, ByVal ctr As IControlBL, dataValue As Object) Implements IKarteiBl.BeforeSetDataValue
    Public Event BeforeSetTableDataValue(dialogPos As Integer, ByVal ctr As IControlBL, dataValue As Object) Implements IKarteiBl.BeforeSetTableDataValue
    Public Event AfterDialogClosed(killDLL As Boolean) Implements IKarteiBl.AfterDialogClosed
    Public Event SpecialButtonExecute(dlginfo As GcfDialogInfo) Implements IKarteiBl.SpecialButtonExecute
    Public Event SpecialButtonGetCaption(dlgInfo As GcfDialogInfo1, ByRef caption As String, finished As Boolean) Implements CynoDor.Contracts.Developer.IKarteiBl.SpecialButtonGetCaption
    Public Event SpecialButtonGetEnabled(dlgInfo As GcfDialogInfo1, ByRef enabled As Boolean, finished As Boolean) Implements CynoDor.Contracts.Developer.IKarteiBl.SpecialButtonGetEnabled
    Public Event SpecialSelectExecute(dlgInfo As GcfDialogInfo) Implements IKarteiBl.SpecialSelectExecute
    Public Event SpecialSelectGetNachTab(dlgInfo As GcfDialogInfo, ByRef nachtab As String) Implements IKarteiBl.SpecialSelectGetNachTab
    Public Event SpecialSelectGetVonTab(dlgInfo As GcfDialogInfo, ByRef vonTab As String) Implements IKarteiBl.SpecialSelectGetVonTab


    Private _dialogButtonControlInfo As GcfControlInfo
    Private _printTables As ArrayList

End Class
