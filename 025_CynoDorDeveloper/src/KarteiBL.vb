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

    Public Event DataPositionChanged As DataPositionChangedEventHandler
    Public Event ShowPicture As ShowPictureEventHandler
    Public Event RefreshData As RefreshDataEventHandler
    Public Event SaveInnerDialog As SaveInnerDialogEventHandler
    Public Event SaveOuterDialog As SaveOuterDialogEventHandler
    Public Event CleanUpInnerDialog As CleanUpInnerDialogEventHandler
    Public Event RefreshInnerDialog As RefreshInnerDialogEventHandler
    Public Event ShowSubDialog As ShowSubDialogEventHandler
    Public Event SetControlReadOnlyEvent As SetControlReadOnlyEventEventHandler
    Public Event SetControlVisibleEvent As SetControlVisibleEventEventHandler
    Public Event SetControlFocusEvent As SetControlFocusEventEventHandler
    Public Event SetDialogTitle As SetDialogTitleEventHandler
    Public Event CloseDialog As CloseDialogEventHandler
    Public Event RunMapBasicAutokartei As RunMapBasicAutokarteiEventHandler
    Public Event AlterTabBoxPageTitleEvent As AlterTabBoxPageTitleEventEventHandler
    Public Event YesOrNoDialog As YesOrNoDialogEventHandler
    Friend Event GetLinkInfos As GetLinkInfosEventHandler
    Public Event DataHasChanged As DataHasChangedEventHandler
    Public Event ShowPrimKeyDlg As ShowPrimKeyDlgEventHandler
    Public Event ShowMessage As ShowMessageEventHandler
    Protected Event RefreshSubSelection As RefreshSubSelectionEventHandler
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
        If ObjectExtensions.IsNull(gcfParam) Then
            Throw New NullReferenceException(String.Format(Resources.Resources.ERR_0022, "GCF"))
        End If
        If ObjectExtensions.IsNull(gis) Then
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
            subSelExists = DataGis.Table(TmpSubdlgSelection).Open AndAlso ObjectExtensions.IsNotNull(selectedTableName)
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

                            If ObjectExtensions.IsNull(DlgInfo) Then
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

                If (ObjectExtensions.IsNull(DlgInfo)) Then
                    DlgInfo = Gcf.GetDialogInfoWithCondition(selectedTableName, TmpSubdlgSelection)

                    If ObjectExtensions.IsNull(DlgInfo) Then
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
                                    If ObjectExtensions.IsNotNull(ObjektgestaltungBL) Then
                                        ObjektgestaltungBL.SetAutoStyle(DlgInfo.AutoStyleSpalte, selectedTableName, DlgInfo.Tabelle)
                                    End If

                                End If
                                If ObjectExtensions.IsNull(DlgInfo) Then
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
                If ObjectExtensions.IsNull(DlgInfo) Then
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
            ' The lock stays held when _AppLockBase is set and no error occurred. Otherwise it is
            ' released, and any caught exception is passed along so the lock handler can report it.
            If Not _AppLockBase OrElse ObjectExtensions.IsNotNull(initErrmsg) Then  ' AppLock beenden; Ausnahme: für "Muss-Sperre" BZW. auch die GAnzen Pläne 
                If ObjectExtensions.IsNull(initErrmsg) Then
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

    Public Event SpecialButtonGetCaption As IKarteiBl.SpecialButtonGetCaptionEventHandler Implements IKarteiBl.SpecialButtonGetCaption
    Public Event SpecialButtonGetEnabled As IKarteiBl.SpecialButtonGetEnabledEventHandler Implements IKarteiBl.SpecialButtonGetEnabled
    Public Event SpecialSelectExecute As IKarteiBl.SpecialSelectExecuteEventHandler Implements IKarteiBl.SpecialSelectExecute
    Public Event SpecialSelectGetNachTab As IKarteiBl.SpecialSelectGetNachTabEventHandler Implements IKarteiBl.SpecialSelectGetNachTab
    Public Event SpecialSelectGetVonTab As IKarteiBl.SpecialSelectGetVonTabEventHandler Implements IKarteiBl.SpecialSelectGetVonTab


    Private _dialogButtonControlInfo As GcfControlInfo
    Private _printTables As ArrayList

End Class
