Imports CynoDor.BL
Imports CynoDor.BL.Classes
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.UI
Imports CynoDor.Gis
Imports CynoDor.Shared

Imports MapInfo.Types

Imports CynoDor.Data.Access
Imports CynoDor.Data
Imports CynoDor.Contracts

Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Shared.DataAccess
Partial Public Class KarteiBL
    Implements IKarteiBl


    ''' <summary>
    ''' Wird nach dem Aktualisieren der Daten aus der SubDB in den Objekten ausgelöst
    ''' </summary>
    Public Event AfterDialogDataRefreshed As IKarteiBl.AfterDialogDataRefreshedEventHandler Implements IKarteiBl.AfterDialogDataRefreshed


    ''' <summary>
    ''' Wird ausgelöst, sobald der Kartei Dialog seine Werte eingestellt und initialisiert hat
    ''' </summary>
    Public Event BeforeDialogOpen As IKarteiBl.BeforeDialogOpenEventHandler Implements IKarteiBl.BeforeDialogOpen


    ''' <summary>
    ''' Erfolgt vor dem Anzeigen des Kartei Dialogs
    ''' </summary>
    Public Event AfterDialogOpen As IKarteiBl.AfterDialogOpenEventHandler Implements IKarteiBl.AfterDialogOpen

    ''' <summary>
    ''' Erfolgt nach dem hinzufügen/Ändern eines Records der SubDB aus dem Kartei Dialog
    ''' </summary>
    Public Event AfterDialogSet As IKarteiBl.AfterDialogSetEventHandler Implements IKarteiBl.AfterDialogSet

    ''' <summary>
    ''' Wird vor dem hinzufügen/ändern eines Records der SubDB ausgelöst
    ''' </summary>
    Public Event BeforeDialogSet As IKarteiBl.BeforeDialogSetEventHandler Implements IKarteiBl.BeforeDialogSet


    ''' <summary>
    ''' The Implements clause binds this event to IKarteiBl.BeforeObjectDelete, so handlers attached
    ''' through the interface and through this class share one invocation list. Its signature is
    ''' fixed by the interface's delegate type and cannot change here alone.
    ''' </summary>
    Public Event BeforeObjectDelete As IKarteiBl.BeforeObjectDeleteEventHandler Implements IKarteiBl.BeforeObjectDelete

    ''' <summary>
    ''' Wird ausgelöst, nachdem Daten aus der Subdatenbank geladen wurden und in der Grundebene anzuzeigen sind
    ''' </summary>
    Public Event BeforeDataApplied As IKarteiBl.BeforeDataAppliedEventHandler Implements IKarteiBl.BeforeDataApplied


    ''' <summary>
    ''' Wird ausgelöst, nachdem Daten aus der Subdatenbank geladen wurden und in der Grundebene anzuzeigen sind
    ''' </summary>
    Public Event AfterDataApplied As IKarteiBl.AfterDataAppliedEventHandler Implements IKarteiBl.AfterDataApplied

    ''' <summary>
    ''' Event wenn die SubAttribute ihre Selektionsabfragen durchgeführt haben
    ''' </summary>
    Public Event BeforeSubDataSelectionsCreated As IKarteiBl.BeforeSubDataSelectionsCreatedEventHandler Implements IKarteiBl.BeforeSubDataSelectionsCreated


    ''' <summary>
    ''' Wird nach der Erstellung der SubDBSelections aufgerufen. Der SubdataDialog CynoDor.Win.Developer
    ''' enthält hierbei die Selections. 
    ''' </summary>
    Public Event AfterSelectionsCreated As IKarteiBl.AfterSelectionsCreatedEventHandler Implements IKarteiBl.AfterSelectionsCreated


    ''' <summary>
    ''' Wird nach dem Einstellen eines Werts durch den Kartei Dialog aufgerufen
    ''' </summary>
    Public Event AfterSetDataValue As IKarteiBl.AfterSetDataValueEventHandler Implements IKarteiBl.AfterSetDataValue

    ''' <summary>
    ''' Wird nach dem Einstellen eines Werts in ein anderes Objekt als einen Hintergrund Dialog aufgerufen
    ''' </summary>
    Public Event AfterSetTableDataValue As IKarteiBl.AfterSetTableDataValueEventHandler Implements IKarteiBl.AfterSetTableDataValue

    ''' <summary>
    '''  Wird vor dem einstellen eines WErts in das Hintergrund Objekt aufgerufen 
    ''' </summary>
    Public Event BeforeSetDataValue As IKarteiBl.BeforeSetDataValueEventHandler Implements IKarteiBl.BeforeSetDataValue
    ''' <summary>
    '''  Wird vor dem einstellen eines WErts in das Hintergrund Objekt aufgerufen 
    ''' </summary>
    Public Event BeforeSetTableDataValue As IKarteiBl.BeforeSetTableDataValueEventHandler Implements IKarteiBl.BeforeSetTableDataValue



    ''' <summary>
    ''' Erfolgt nach dem Schließen des Kartei Dialogs
    ''' </summary>
    Public Event AfterDialogClosed As IKarteiBl.AfterDialogClosedEventHandler Implements IKarteiBl.AfterDialogClosed


    ''' <summary>
    ''' Like every Visual Basic event here, raising it with no handlers attached does nothing and
    ''' throws no error. Attached handlers run one after another on the raising thread, in the order
    ''' they were added. An exception in one handler stops the handlers after it.
    ''' </summary>
    Public Event SpecialButtonExecute As IKarteiBl.SpecialButtonExecuteEventHandler Implements IKarteiBl.SpecialButtonExecute




End Class
