Imports System.Data
Imports CynoDor.Contracts.Gis

Namespace Developer
''' <summary>
''' Interface für die Logik des Karteischrankes
''' </summary>
<CLSCompliant(True)>
Public Interface IKarteiBl

#Region "Structures"
    ''' <summary>
    ''' Art der auf die Funktion zugreifenden Methode der Klasse
    ''' </summary>
    ''' <remarks></remarks>
    Enum SenderFunctionEnum
        ''' <summary>
        ''' keine Art definiert
        ''' </summary>
        ''' <remarks></remarks>
        None = 0
        ''' <summary>
        ''' OK-Button wurde geklickt
        ''' </summary>
        ''' <remarks></remarks>
        OKClicked = 1
        ''' <summary>
        ''' Anwenden-Button wurde geklickt
        ''' </summary>
        ''' <remarks></remarks>
        ApplyClicked = 2
        ''' <summary>
        ''' Löschen-Button wurde geklickt
        ''' </summary>
        ''' <remarks></remarks>
        DeleteClicked = 3
        ''' <summary>
        ''' Die Daten sollen angewendet werden
        ''' </summary>
        ''' <remarks></remarks>
        ApplyData = 4
        ''' <summary>
        ''' Ein Datensatz wird geholt
        ''' </summary>
        ''' <remarks></remarks>
        FetchRecord = 5
        ''' <summary>
        ''' Der erste Datensatz wird geholt
        ''' </summary>
        ''' <remarks></remarks>
        FetchFirstRecord = 6
        ''' <summary>
        ''' Der nächste Datensatz wird geholt
        ''' </summary>
        ''' <remarks></remarks>
        FetchNextRecord = 7
        ''' <summary>
        ''' Der vorherige Datensatz wird geholt
        ''' </summary>
        ''' <remarks></remarks>
        FetchPrevRecord = 8
        ''' <summary>
        ''' Der letzte Datensatz wird geholt
        ''' </summary>
        ''' <remarks></remarks>
        FetchLastRecord = 9

        ''' <summary>
        ''' SaveInnerDialog, CloseControl and SaveOuterDialog carry fixed numbers like the
        ''' documented members, so the values handlers compare against stay stable. Every number
        ''' from 0 to 14 is taken, so a new member needs a free number such as 15.
        ''' </summary>
        SaveInnerDialog = 10

        CloseControl = 11

        ''' <summary>
        ''' Der linkbox Daten wurden verändert
        ''' </summary>
        ''' <remarks></remarks>
        LinkBoxDataChanged = 12


        ''' <summary>
        '''  eine DialogBox Wert wurde erstellt
        ''' </summary>
        AddDialogBoxValue = 13

        ''' <summary>
        ''' The enum is Integer-backed, so this member is stored as 14 in the SenderFunction field
        ''' of both event structures.
        ''' </summary>
        SaveOuterDialog = 14
        ' Names the record card (025, the newer Developer generation) uses
        ApplyClick = ApplyClicked
        Delete = DeleteClicked
        AddNewDialogBoxValue = AddDialogBoxValue
        CanCloseControl = CloseControl
        LinkBox = LinkBoxDataChanged
        DataHasChanged = 15
        FrmSaveButton = 16
        InnerDialog = 17
        SingleFetchRecord = 18
    End Enum

    ''' <summary>
    ''' Raised ByRef through AddNewDialogBoxValue. This is a Structure, so assigning it copies all
    ''' fields. A handler must write to the e parameter it receives. Changes made to a copy, such as
    ''' one held in a local variable, never reach the raiser.
    ''' </summary>
    Structure AddDataEventArgs
        ''' <summary>
        ''' False in a new instance; a handler sets it on the ByRef argument.
        ''' </summary>
        Dim Cancel As Boolean
        ''' <summary>
        ''' Tells the handler which action raised the event. It reads None (0) when the raiser has
        ''' not set it.
        ''' </summary>
        Dim SenderFunction As SenderFunctionEnum

    End Structure

    ''' <summary>
    ''' Raised ByRef through BeforeDataApplied. As with AddDataEventArgs, this is a Structure, so
    ''' only writes made to the e parameter itself are seen after the event returns.
    ''' </summary>
    Structure SaveDataEventArgs
        Dim Cancel As Boolean
        ''' <summary>
        ''' None (0) when not set. Otherwise it names the action from SenderFunctionEnum, for
        ''' example OKClicked = 1 or ApplyClicked = 2.
        ''' </summary>
        Dim SenderFunction As SenderFunctionEnum
        ''' <summary>
        ''' False in a new instance.
        ''' </summary>
        Dim DataHasChanges As Boolean
    End Structure

#End Region

#Region "Events"

    ''' <summary>
    ''' Das Ereignis <c>DisableNoDialogOpenUpdate</c> wird ausgelöst, wenn der Dialog noch nicht geöffnet wurde.
    ''' </summary>
    ''' <param name="disable">True, dann wird bei einem Kartenfenster-Sync das <c>FetchRecord</c>-Ereignis nicht augerufen</param>
    ''' <remarks></remarks>
    Event DisableNoDialogOpenUpdate(ByRef disable As Boolean)

    ''' <summary>
    ''' Das Ereignis <c>CheckBoxExecute</c> wird ausgelöst, wenn der Wert einer Checkbox geändert wurde.
    ''' </summary>
    ''' <param name="ctlInfo">Die Informationen zur CheckBox</param>
    ''' <param name="value">Der neue Checkbox Wert</param>
    ''' <remarks></remarks>
    Event CheckBoxExecute(ByVal ctlInfo As IGcfControlInfo, ByVal value As Boolean)

    ''' <summary>
    ''' Das Ereignis <c>DialogOK</c> wird zu Beginn einer Sicherung ausgelöst
    ''' </summary>
    ''' <param name="cancel">True, um die Sicherung abzubrechen, ansonsten False</param>
    ''' <remarks></remarks>
    Event DialogOK(ByRef cancel As Boolean)

    ''' <summary>
    ''' Das Ereignis <c>AfterDialogDataRefreshed</c> wird ausgelöst, nachdem die Dialogdaten zurückgesetzt wurden. <example> HasNewObject </example>
    ''' </summary>
    ''' <remarks></remarks>
    Event AfterDialogDataRefreshed()


    ''' <summary>
    ''' Das Ereignis <c>BeforeDialogOpen</c> wird bevor Öffnen eines Dialogs ausgelöst
    ''' </summary>
    ''' <param name="cancel">True, um Abbrechen, ansonsten False</param>
    ''' <remarks></remarks>
    Event BeforeDialogOpen(ByRef cancel As Boolean)

    ''' <summary>
    ''' Das Ereignis <c>AfterDialogOpen</c> wird nachdem Öffnen eines Dialogs ausgelöst
    ''' </summary>
    ''' <remarks></remarks>
    Event AfterDialogOpen()

    ''' <summary>
    ''' Das Ereignis <c>BeforeDialogSet</c> wird vor dem Setzen eines DialogWerte ausgelöst.
    ''' </summary>
    ''' <remarks></remarks>
    Event BeforeDialogSet()

    ''' <summary>
    ''' Das Ereignis <c>AfterDialogSet</c> wird nach dem Setzen eines DialogWerte ausgelöst.
    ''' </summary>
    ''' <remarks></remarks>
    Event AfterDialogSet()

    ''' <summary>
    ''' Das Ereignis <c>NewAutoKeyValueSet</c> wird nachdem der Autoy eines neuen Objekt werden gesetzt wurde. <example> Autokey, StandardValue  </example>
    ''' </summary>
    ''' <remarks></remarks>
    Event NewAutoKeyValueSet()

    ''' <summary>
    ''' Das Ereignis <c>NewSubObjectExecute</c> wird ausgelöst, wenn ein neuen KarteiObjekt erstellt wird (Es kann ein SubObjekt sein).
    ''' </summary>
    ''' <remarks></remarks>
    Event NewSubObjectExecute()


    ''' <summary>
    ''' Das Ereignis <c>BeforeObjectDelete</c> wird ausgelöst, bevor des Objekt wird gelöscht.
    ''' </summary>
    ''' <remarks></remarks>
    Event BeforeObjectDelete(ByRef cancel As Boolean)

    ''' <summary>
    ''' Das Ereignis <c>BeforeDataApplied</c> wird ausgelöst, bevor nach der Datensicherung
    ''' </summary>
    ''' <remarks></remarks>
    Event BeforeDataApplied(ByRef e As SaveDataEventArgs)


    ''' <summary>
    ''' Das Ereignis <c>AfterDataApplied</c> wird ausgelöst, nach der Datensicherung
    ''' </summary>
    ''' <remarks></remarks>
    Event AfterDataApplied()

    ''' <summary>
    ''' Das Ereignis <c>BeforeSubDataSelectionsCreated</c> wird ausgelöst, bevor das Neuladen der Sub-Daten bei Kartenfenster-Sync
    ''' </summary>
    ''' <remarks></remarks>
    Event BeforeSubDataSelectionsCreated()

    ''' <summary>
    ''' Das Ereignis <c>AfterSelectionsCreated</c> wird ausgelöst, nachdem die Selektionen für den Kartensync erzeugt worden sind.
    ''' </summary>
    ''' <param name="reload">Bei True wird das Objekt neu geladen, ansonsten nicht</param>
    ''' <remarks></remarks>
    Event AfterSelectionsCreated(ByRef reload As Boolean)


    ''' <summary>
    ''' Das Ereignis <c>BeforeSetDataValue</c> wird bevor der Wert einer Steuereinheit gesetzt wird ausgelöst. 
    ''' </summary>
    ''' <param name="controlInfo">Die Informationen zur Steuereinheit</param>
    ''' <param name="newValue">Der neue Wert</param>
    ''' <param name="cancel">True, um den Ereignisstatus abzubrechen, ansonsten False</param>
    ''' <remarks></remarks>
    Event BeforeSetDataValue(ByVal controlInfo As IGcfControlInfo, ByRef newValue As String, ByRef cancel As Boolean)

    ''' <summary>
    ''' Das Ereignis <c>AfterSetDataValue</c> wird ausgelöst, nachdem den Wert einer Steuereinheit gesetzt wurde.
    ''' </summary>
    ''' <param name="controlInfo">Die Informationen zur Steuereinheit</param>
    ''' <param name="newValue">Der neue Wert</param>
    ''' <remarks></remarks>
    Event AfterSetDataValue(ByVal controlInfo As IGcfControlInfo, ByVal newValue As String)

    ''' <summary>
    ''' Das Ereignis <c>BeforeSetTableDataValue</c> wird ausgelöst, before setting the value of a control. 
    ''' <note>Kein DbSpalte notwendig.</note>
    ''' </summary>
    ''' <param name="controlInfo">Die Informationen zur Steuereinheit </param>
    ''' <param name="valRow">Aktuellen Zeile</param>
    ''' <param name="cancel">True, um den Ereignisstatus abzubrechen, ansonsten False</param>
    ''' <remarks></remarks>
    Event BeforeSetTableDataValue(ByVal controlInfo As IGcfControlInfo, ByVal valRow As DataRow, ByRef cancel As Boolean)

    ''' <summary>
    ''' Das Ereignis <c>AfterSetTableDataValue</c> wird ausgelöst, nachdem den Wert einer Steuereinheit gesetzt wurde. 
    ''' <note>Kein DbSpalte notwendig.</note>
    ''' </summary>
    ''' <param name="controlInfo">Die Informationen zur Steuereinheit </param>
    ''' <param name="valRow">Aktuellen Zeile</param>
    ''' <remarks></remarks>
    Event AfterSetTableDataValue(ByVal controlInfo As IGcfControlInfo, ByVal valRow As DataRow)

    ''' <summary>
    ''' Das Ereignis <c>AfterDialogClosed</c> wird ausgelöst, nachdem der Dialog geschlossen wurde.
    ''' </summary>
    ''' <remarks></remarks>
    Event AfterDialogClosed()

    ''' <summary>
    ''' Das Ereignis <c>AddNewDialogBoxValue</c> wird ausgelöst, nachdem 
    ''' ein neuen DialogBox wert eingetragen werde soll.
    ''' </summary>
    ''' <param name="controlInfo">Die Informationen zur Steuereinheit</param>
    ''' <param name="selName">Selection name</param>
    ''' <param name="e">Die EventArgs <see cref="AddDataEventArgs"/></param>
    ''' <remarks></remarks>
    Event AddNewDialogBoxValue(ByVal controlInfo As IGcfControlInfo, ByVal selName As String, ByRef e As AddDataEventArgs)

    ''' <summary>
    ''' Das Ereignis <c>SpecialSelectGetVonTab</c> wird ausgelöst, if a special link whith <c>Control.$specialAction.GetVonTab:</c>
    ''' </summary>
    ''' <param name="specialLink">Erlaubte Typen: linkdialog:, lookupSQL, lookupText:, lookupDialog:, lookupSQL:, PlugIn:</param>
    ''' <param name="vonTabName">Die Von-Tabelle</param>
    ''' <remarks></remarks>
    Event SpecialSelectGetVonTab(ByVal specialLink As String, ByRef vonTabName As String)

    ''' <summary>
    ''' Das Ereignis <c>SpecialSelectGetNachTab</c> wird ausgelöst, if a special link whith <c>Control.$specialAction.GetNachTab:</c>
    ''' </summary>
    ''' <param name="specialLink">Erlaubte Typen: linkdialog:, lookupSQL, lookupText:, lookupDialog:, lookupSQL:, plugin.dll</param>
    ''' <param name="nachTabName">Die Nach-Tabelle</param>
    ''' <remarks></remarks>
    Event SpecialSelectGetNachTab(ByVal specialLink As String, ByRef nachTabName As String)


    ''' <summary>
    ''' Das Ereignis <c>SpecialSelectExecute</c> wird ausgelöst, if a special link whith <c>Control.$specialAction.Execute:</c>
    ''' </summary>
    ''' <param name="specialLink">Erlaubte Typen: linkdialog:, lookupSQL, lookupText:, lookupDialog:, lookupSQL:, plugin.dll</param>
    ''' <param name="selectionName"> SelectionName</param>
    ''' <remarks></remarks>
    Event SpecialSelectExecute(ByVal specialLink As String, ByVal selectionName As String)


    ''' <summary>
    ''' Das Ereignis <c>SpecialButtonGetEnabled</c> wird ausgelöst, if a special button whith <c>Control.$specialAction.GetEnabled:</c>
    ''' </summary>
    ''' <param name="ctlInfo">Informationen zur Steuereinheit</param>
    ''' <param name="enabled">True, wenn aktiviert, ansonsten False</param>
    ''' <remarks></remarks>
    Event SpecialButtonGetEnabled(ByVal ctlInfo As IGcfControlInfo, ByRef enabled As Boolean)


    ''' <summary>
    ''' Das Ereignis <c>SpecialButtonGetCaption</c> wird ausgelöst, if a special button whith <c>Control.$specialAction.GetCaption:</c>
    ''' </summary>
    ''' <param name="ctlInfo">Informationen zur Steuereinheit</param>
    ''' <param name="caption">Der Caption</param>
    ''' <remarks></remarks>
    Event SpecialButtonGetCaption(ByVal ctlInfo As IGcfControlInfo, ByRef caption As String)


    ''' <summary>
    ''' Das Ereignis <c>SpecialButtonExecute</c> wird ausgelöst, if a special button whith <c>Control.$specialAction.Execute:</c>
    ''' </summary>
    ''' <param name="ctlInfo">Informationen zur Steuereinheit</param>
    ''' <remarks></remarks>
    Event SpecialButtonExecute(ByVal ctlInfo As IGcfControlInfo)


#End Region


#Region "Properties"

    ''' <summary>
    ''' Retrieves der Datenposition
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property DataPosition As Integer

    ''' <summary>
    ''' Retrieves die Anzahl der Daten out of the table, the data (selection) 
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property DataCount As Integer

    ''' <summary>
    ''' Retrieves die Gis-Anwendungsfenster von dem Karteischrank 
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property MainGis As IGisMain

    ''' <summary>
    ''' Retrieves der Zugriff auf dem GIS <see cref="IGisApplication"/>
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ApplicationGis As IGisApplication

    ''' <summary>
    ''' Retrieves die Gis Data <see cref="IGisData"/> 
    ''' </summary>
    ReadOnly Property DataGis As IGisData

    ''' <summary>
    ''' Retrieves die Gcf-Dateiinformationen <see cref="IGcfInfo"/> 
    ''' </summary>
    ReadOnly Property Gcf As IGcfInfo

    ''' <summary>
    ''' Retrieves die Globalen <see cref="IGlobals"/> Informationen und Methoden.
    ''' </summary>
    ReadOnly Property Globals As IGlobals
#End Region

#Region "GCF-Dialog-Informationen"

    ''' <summary>
    ''' Gibt Informationen über die Dialogzeichenfolge zurück. <see cref="IGcfDialogInfo"/>
    ''' </summary>
    ''' <returns>Die Dialog-Information</returns>
    Function GetDialogInfo() As IGcfDialogInfo

    ''' <summary>
    ''' Gibt Informationen über die Dialogbene zurück.
    ''' </summary>
    ''' <returns>Die Dialogebene</returns>
    Function GetDialogLevel() As Integer

    ''' <summary>
    ''' Gibt Informationen über die Anwendungszeichenfolge zurück. <see cref="IGcfFApplicationInfo"/>.
    ''' </summary>
    ''' <returns>Die Gcf-Anwendungsinformation.</returns>
    Function GetApplicationInfo() As IGcfFApplicationInfo

#End Region

#Region "Selection-Name"

    ''' <summary>
    ''' Ruft den Selection-Namen des Hauptobjekts ab.  <example>  </example>
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSelectionNameMain() As String

    ''' <summary>
    ''' Ruft den Selection-Namen des aktuellen Objektes.. <example>  </example>
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSelectionNameCurrent() As String


    ''' <summary>
    ''' Ruft den Selection-Namen der aktuellen Grafikobjekteebene.. <example>  </example>
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSelectionNameGrafik() As String


    ''' <summary>
    ''' Ruft den Selection-Namen der aktuellen Grafikobjekt.. <example>  </example>
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSelectionNameCurrentGrafik() As String


    ''' <summary>
    ''' Rufen Sie den Namen der Auswahl über die Dbspalte ab. <example>  </example>
    ''' </summary>
    ''' <param name="ctlInfo"> Informations sur le contrôle</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSelectionNameControl(ByVal ctlInfo As IGcfControlInfo) As String

    ''' <summary>
    ''' Erhalten Sie den Namen der Selektion von einem besonderen Punkt.  <example> 1,2,4,5,10,12...</example>
    ''' </summary>
    ''' <param name="ctlId"></param>
    ''' <returns></returns>
    Function GetSelectionNameControl(ByVal ctlId As Long) As String

    ''' <summary>
    ''' Ruft den Selektionsnamen von der Basistabelle aus Die Selektion automatisch erstellen, wenn es noch nicht existiert.
    ''' </summary>
    ''' <param name="baseTableName"></param>
    ''' <returns></returns>
    Function GetSelectionNameFromBaseTable(ByVal baseTableName As String) As String

    ''' <summary>
    ''' Holen Sie sich den Basisnamen aus dem Selektionsnamen.
    ''' </summary>
    ''' <param name="selName"></param>
    ''' <returns></returns>
    Function GetBaseTableNameFromSelectionName(ByVal selName As String) As String

#End Region


#Region "Wert-Steuereinheit"

    ''' <summary>
    ''' Wert-Steuereinheit setzen
    ''' </summary>
    ''' <param name="ctlId"></param>
    ''' <param name="value"></param>
    ''' <param name="exMsg"></param>
    Sub SetControlValueById(ByVal ctlId As Long, ByVal value As String, ByRef exMsg As String)

    ''' <summary>
    ''' Wert-Steuereinheit setzen
    ''' </summary>
    ''' <param name="trigger"></param>
    ''' <param name="value"></param>
    ''' <param name="exMsg"></param>
    Sub SetControlValueByTrigger(ByVal trigger As Integer, ByVal value As String, ByRef exMsg As String)

    ''' <summary>
    ''' Wert-Steuereinheit setzen
    ''' </summary>
    ''' <param name="dbSpalte"></param>
    ''' <param name="value"></param>
    ''' <param name="exMsg"></param>
    Sub SetControlValueByDBSpalte(ByVal dbSpalte As String, ByVal value As String, ByRef exMsg As String)

#End Region

#Region "GetControlValue"

    ''' <summary>
    ''' Erhalten Sie den Wert der Steuerelemente durch seine ID.
    ''' </summary>
    ''' <param name="ctlId"></param>
    ''' <returns>Wert der Steuerelemente</returns>
    Function GetControlValueById(ByVal ctlId As Long) As String

    ''' <summary>
    ''' Erhalten Sie den Wert der Steuerelemente durch ihre gcf-Triger.
    ''' </summary>
    ''' <param name="trigger"></param>
    ''' <returns>Wert der Steuerelemente</returns>
    Function GetControlValueByTrigger(ByVal trigger As Integer) As String

    ''' <summary>
    ''' Erhalten Sie den Wert der Steuerelemente durch ihre DB-Spalte-Name.
    ''' </summary>
    ''' <param name="dbSpalte"></param>
    ''' <returns>Wert der Steuerelemente</returns>
    Function GetControlValueByDbSpalte(ByVal dbSpalte As String) As String


#End Region

#Region "Steuereinheiten Schreibgeschützt"

    ''' <summary>
    ''' Setzen Sie den steuerelementen readOnly durch seine ID.
    ''' </summary>
    ''' <param name="ctlId">ID</param>
    ''' <param name="value">ReadOnly True or false</param>
    Sub SetControlReadOnlyById(ByVal ctlId As Long, ByVal value As Boolean)

    ''' <summary>
    ''' Setzen Sie den Steuerelemente readOnly nach ihre gcf-Triger.
    ''' </summary>
    ''' <param name="trigger">gcf-Triger</param>
    ''' <param name="value">ReadOnly True or false</param>
    Sub SetControlReadOnlyByTrigger(ByVal trigger As Integer, ByVal value As Boolean)

    ''' <summary>
    ''' Setzen Sie den Steuerelemente readOnly läuft nach seinem Dialogid.
    ''' </summary>
    ''' <param name="dialogId">Dialog Id</param>
    ''' <param name="value">ReadOnly True or false</param>
    Sub SetControlReadOnlyByDialogId(ByVal dialogId As Integer, ByVal value As Boolean)

    ''' <summary>
    ''' Setzen Sie den Steuerelemente readOnly nach ihre db-Spalte-Name.
    ''' </summary>
    ''' <param name="dbSpalte">db-Spalte</param>
    ''' <param name="value">ReadOnly True or false</param>
    Sub SetControlReadOnlyByDbSpalte(ByVal dbSpalte As String, ByVal value As Boolean)

#End Region

#Region "Steuereinheiten Sichtbar"

    ''' <summary>
    ''' Setzen Sie die Steuereinheiten sichtbar oder nicht nach ihre Id-CTLID.
    ''' </summary>
    ''' <param name="ctlId">Id</param>
    ''' <param name="visible">True,zu der versteckten Steuereinheit</param>
    Sub SetControlVisibleById(ByVal ctlId As Long, ByVal visible As Boolean)

    ''' <summary>
    ''' Setzen Sie die Steuereinheiten sichtbar oder nicht nach ihrem Trigger
    ''' </summary>
    ''' <param name="trigger">gcf-Trigger der Steuereinheiten</param>
    ''' <param name="visible">True,zu der versteckten Steuereinheit</param>
    Sub SetControlVisibleByTrigger(ByVal trigger As Integer, ByVal visible As Boolean)

    ''' <summary>
    ''' Setzen Sie die Steuereinheiten sichtbar oder nicht nach seine DB-Spalte
    ''' </summary>
    ''' <param name="dbSpalte">dbSpalte der Steuereinheiten</param>
    ''' <param name="visible">True,zu der versteckten Steuereinheit</param>
    Sub SetControlVisibleByDbSpalte(ByVal dbSpalte As String, ByVal visible As Boolean)

#End Region

#Region "DatenVariable"

    ''' <summary>
    ''' Wendet sich die validation und die Datenänderung auf alle Tabellen an.
    ''' </summary>
    Sub ApplyData()

    ''' <summary>
    ''' Datentabellen die im Hauptdialog angezeigt werden löschen.
    ''' </summary>
    ''' <param name="cancel">True, , sonst False</param>
    ''' <param name="closeDialog">Dialog Schließen</param>
    Sub DeleteData(ByRef cancel As Boolean, ByVal closeDialog As Boolean)

#End Region

#Region "Methode"

    ''' <summary>
    ''' Zeigt die Basis-Autokartei Makro
    ''' </summary>
    Sub ShowMapBasicAutokartei()

    ''' <summary>
    ''' Daten Tabelle in dem Hintergrund verwalten.<see cref="DataTable"/> für die Nachtschlagen.
    ''' </summary>
    ''' <param name="tableName">Datenbanktabelle Name</param>
    ''' <returns>Datentabelle</returns>
    Function GetBackgroundDataTable(ByVal tableName As String) As DataTable

#End Region

#Region "FocusSteuereinheiten"

    ''' <summary>
    ''' Setzen das Fokus zu den Steuereinheiten nach seine CTLID.
    ''' </summary>
    ''' <param name="ctlId">CTLID</param>
    Sub SetControlFocusById(ByVal ctlId As Long)

    ''' <summary>
    ''' Setzen das Fokus zu den Steuereinheiten nach Trigger.
    ''' </summary>
    ''' <param name="trigger">gcf-Trigger</param>
    Sub SetControlFocusByTrigger(ByVal trigger As Integer)

    ''' <summary>
    ''' Setzen das Fokus zu den Steuereinheiten nach seine DB-Spalte.
    ''' </summary>
    ''' <param name="dbSpalte">gcf dbSpalte</param>
    Sub SetControlFocusByDbSpalte(ByVal dbSpalte As String)

#End Region

#Region "Steuereinheit Aktualisieren"
    ''' <summary>
    ''' Eine Steuereinheit nach seine ID aktualisieren.
    ''' </summary>
    ''' <remarks></remarks>
    Sub SetControlRefreshById(ByVal ctlId As Long)

    ''' <summary>
    ''' Eine Steuereinheit nach seine Trigger aktualisieren.
    ''' </summary>
    ''' <param name="trigger"></param>
    ''' <remarks></remarks>
    Sub SetControlRefreshByTrigger(ByVal trigger As Integer)

    ''' <summary>
    ''' Eine Steuereinheit nach seine DB-Spalte -Namen aktualisieren.
    ''' </summary>
    ''' <param name="dbSpalte"></param>
    ''' <remarks></remarks>
    Sub SetControlRefreshByDbSpalte(ByVal dbSpalte As String)
#End Region

#Region "OpenDialog"

    ''' <summary>
    ''' Neuzeichnen des Hauptdialogs.
    ''' </summary>
    Sub DialogRefresh()

    ''' <summary>
    ''' Den Dialog Titel durch die Dialog Id setzen über <paramref name="replace"/>.
    ''' </summary>
    ''' <param name="dialogId">Dialog Id</param>
    ''' <param name="value">Text</param>
    ''' <param name="replace">True für ersetzen Sie die Jetzige DialogTitle.</param>
    Sub SetDialogTitleByDialogId(ByVal dialogId As Integer, ByVal value As String, ByVal replace As Boolean)

#End Region

#Region "Beispiel"

    ''' <summary>
    ''' Ausführung einer Funktion eines installierten Plugins.
    ''' </summary>
    ''' <param name="functionName">Name der Funktion</param>
    Sub ExecutePlugInFunction(ByVal functionName As String)

#End Region

#Region "flag"

    ''' <summary>
    ''' Schreiben Sie die Liste <paramref name="tableName"/> auf die Liste der Aktualisierten Tabellen
    ''' </summary>
    ''' <param name="tableName">Name der Tabelle</param>
    Sub AddModifiedTableToRefresh(ByVal tableName As String)

#End Region


    ''' <summary>
    ''' The control is identified only by an IGcfControlInfo; unlike the value, focus and visibility
    ''' members, there is no Id, Trigger or DbSpalte overload.
    ''' </summary>
    Function GetDocumentBoxFilePath(ByVal ctlInfo As IGcfControlInfo) As String

End Interface
End Namespace
