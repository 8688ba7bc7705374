Option Explicit On
Option Strict On
Option Infer Off

''' <summary> Score : BasePlugIn - Is the base class for a CynoDor plugin (Studio and Process Server).  
'''   This class implements IPlugIn and defines a default implementation. </summary>
''' <remarks> Inherit from this class instead of implementing <see cref="IPlugIn">the interface <b>IPlugIn</b></see>.
'''           The design-time part of CynoDor Studio only recognizes PlugIns derived from this class. </remarks>
Public MustInherit Class BasePlugIn
	Implements Developer.PlugIn.IPlugIn

	''' <summary> Defg - direct reference to the CynoDor karteibl object. </summary>
	'''<datecreated>2009-06-30</datecreated>
	'''<dateupdated>2009-10-05</dateupdated>
	'''<version>1.2</version>
	Protected WithEvents KarteiBl As Developer.IKarteiBl

	''' <summary> Default reference to the GIS-Data interface </summary>
	Protected DataGis As Gis.IGisData

	''' <summary> Default reference to the GIS-Application interface </summary>
	Protected AppGis As Gis.IGisApplication

	''' <summary> Prepares the necessary settings for the plugin</summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Public Overridable Sub InitializeKarteiBl(ByVal karteiBl As Developer.IKarteiBl) Implements Developer.PlugIn.IPlugIn.InitializeKarteiBl
		' Assigning the WithEvents field is what connects every Handles KarteiBl clause in
		' this class. Until this runs, none of the overridable handlers fire. An override of
		' this method must call the base version or assign KarteiBl itself, or the plugin gets
		' no form events. Assigning a different object detaches the handlers from the previous
		' one, so only the most recently assigned object raises events here.
		Me.KarteiBl = karteiBl
		' The argument must not be Nothing. A Nothing value is stored in KarteiBl above
		' without error, then fails here with NullReferenceException, leaving DataGis and
		' AppGis unchanged.
		DataGis = karteiBl.DataGis
		' DataGis and AppGis are read only once, here. If karteiBl later returns different
		' instances from these properties, the fields keep the ones read now until this method
		' runs again.
		AppGis = karteiBl.ApplicationGis
	End Sub

	''' <see cref="IPlugIn.ExecuteFunction" />
	''' <version>2.00.001</version>
	Public Overridable Sub ExecuteFunction(ByVal functionName As String) Implements Developer.PlugIn.IPlugIn.ExecuteFunction
	End Sub

	''' <summary> Nach Anwender is freigegeben. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub BeforeDataApplied(ByRef e As Developer.IKarteiBl.SaveDataEventArgs) Handles KarteiBl.BeforeDataApplied
	End Sub

	''' <summary> Immer aufgerufen wenn neue Daten in einer Dialogbox ausgewählt werden. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub AddNewDialogBoxValue(ByVal controlInfo As Developer.IGcfControlInfo, ByVal selName As String, ByRef e As Developer.IKarteiBl.AddDataEventArgs) Handles KarteiBl.AddNewDialogBoxValue
	End Sub

	''' <summary> Nach dem Speichern wurde die Anwenderdatenbank freigegeben. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub AfterDataApplied() Handles KarteiBl.AfterDataApplied
	End Sub

	''' <summary> Nach dem Schließen der Eingabemaske. </summary>
	''' <datecreated>2010-12-10</datecreated>
	''' <dateupdated>2010-12-10</dateupdated>
	''' <version>2.01.005</version>
	Protected Overridable Sub AfterDialogClosed() Handles KarteiBl.AfterDialogClosed
	End Sub

	''' <summary> Nachdem die dynamischen Steuerelemente aktualisiert wurden. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub AfterDialogDataRefreshed() Handles KarteiBl.AfterDialogDataRefreshed
	End Sub

	''' <summary> Immer sofort nach Eintrag, Ansicht oder Download aufgerufen. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub AfterDialogOpen() Handles KarteiBl.AfterDialogOpen
	End Sub

	''' <summary> Nachdem ein Datensatz zur editierung vorbereitet wurde. </summary>
	''' <remarks> In dieser Methode sollten alle Editiersachen erlaubt oder verboten werden, es sind Labels
	''' einfärben Componenten entsperren usw. erlaubt. </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub AfterDialogSet() Handles KarteiBl.AfterDialogSet
	End Sub

	''' <summary> Auswahlen sind erstellt (Defg) - neu Laden der Auswahlen durch Plugin möglich. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub AfterSelectionsCreated(ByRef reload As Boolean) Handles KarteiBl.AfterSelectionsCreated
	End Sub

	''' <summary> Nachdem ein Daten-Field einen Wert zugewiesen bekommen hat. </summary>
	''' <remarks> In dieser Methode sollten alle Editiersachen erlaubt oder verboten werden, es sind Labels
	''' einfärben Componenten entsperren usw. erlaubt darf </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub AfterSetDataValue(ByVal controlInfo As Developer.IGcfControlInfo, ByVal newValue As String) Handles KarteiBl.AfterSetDataValue
	End Sub

	''' <summary> Nachdem ein Kaskadierungs-Field einen Wert zugewiesen bekommen hat. </summary>
	''' <remarks> In dieser Methode sollten alle Editiersachen erlaubt oder verboten werden, es sind Labels
	''' einfärben Componenten entsperren usw. erlaubt darf </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub AfterSetTableDataValue(ByVal controlInfo As Developer.IGcfControlInfo, ByVal valRow As DataRow) Handles KarteiBl.AfterSetTableDataValue
	End Sub

	''' <summary> Immer bevor eine Ansicht-/ Downloadmaske geöffnet wird oder die Hilfe angezeigt wird </summary>
	''' <remarks> Kann zum Abbruch verwendet werden </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>1.3</version>
	Protected Overridable Sub BeforeDialogOpen(ByRef cancel As Boolean) Handles KarteiBl.BeforeDialogOpen
	End Sub

	''' <summary> Vor dem suchen verschiedener Informationen, z.B. erlaubte/ verbotene Funktionen usw. erlaubt
	''' darf nicht durch beeinflusst werden </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>1.3</version>
	Protected Overridable Sub BeforeDialogSet() Handles KarteiBl.BeforeDialogSet
	End Sub

	''' <summary> Vor einer Sachdaten-Selektion. </summary>
	''' <remarks> Kann zum Abbruch verwendet werden </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>1.3</version>
	Protected Overridable Sub BeforeObjectDelete(ByRef cancel As Boolean) Handles KarteiBl.BeforeObjectDelete
	End Sub

	''' <summary> Vor dem setzen eines Daten-Field Wertes. </summary>
	''' <remarks> Kann zum Abbruch verwendet werden </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>1.3</version>
	Protected Overridable Sub BeforeSetDataValue(ByVal controlInfo As Developer.IGcfControlInfo, ByRef newValue As String, ByRef cancel As Boolean) Handles KarteiBl.BeforeSetDataValue
	End Sub

	''' <summary> Vor dem setzen eines Kask. Field Wertes. </summary>
	''' <remarks> Kann zum Abbruch verwendet werden </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>1.3</version>
	Protected Overridable Sub BeforeSetTableDataValue(ByVal controlInfo As Developer.IGcfControlInfo, ByVal valRow As DataRow, ByRef cancel As Boolean) Handles KarteiBl.BeforeSetTableDataValue
	End Sub

	''' <summary> Bevor SubTab-Selections erstellt wurden. So kann durch ändern der Werte der SubTab-Selections
	''' das Verhalten gesteuert werden. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub BeforeSubDataSelectionsCreated() Handles KarteiBl.BeforeSubDataSelectionsCreated
	End Sub

	''' <summary> Nach Anwenderklick als Ereignis für einen Eingabecontainer, wenn dieser nicht mehr als
	''' Druckknopf erkennbar sein soll. </summary>
	''' <datecreated>2009-09-30</datecreated>
	''' <dateupdated>2009-10-06</dateupdated>
	''' <version>2.00.100</version>
	Protected Overridable Sub CheckBoxExecute(ByVal ctlInfo As Developer.IGcfControlInfo, _
	   ByVal value As Boolean) Handles KarteiBl.CheckBoxExecute
	End Sub

	''' <summary> Nachdem der Anwender auf OK bzw. der Datenbank anwenden geklickt hat.  </summary>
	''' <remarks> Kann zum Abbruch verwendet werden </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>1.3</version>
	Protected Overridable Sub DialogOk(ByRef cancel As Boolean) Handles KarteiBl.DialogOK
	End Sub

	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub DisableNoDialogOpenUpdate(ByRef disable As Boolean) Handles KarteiBl.DisableNoDialogOpenUpdate
	End Sub

	''' <summary> Nachdem ein neuer AutoKey gesetzt wurde. Merksatz: Nicht beim laden einer Info, sondern nur
	''' wenn ein neuer Datensatz angelegt wird </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub NewAutoKeyValueSet() Handles KarteiBl.NewAutoKeyValueSet
	End Sub

	''' <summary> Als reaktion auf einen Klick auf einen Datenblatt Button, der vom selektierten Datensatz den
	''' Prev Schlüssel ins Userfield überschreibt. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub NewSubObjectExecute() Handles KarteiBl.NewSubObjectExecute
	End Sub

	''' <summary> Nach Anwenderklick als Ereignis für einen Eingabecontainer. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub SpecialButtonExecute(ByVal ctlInfo As Developer.IGcfControlInfo) Handles KarteiBl.SpecialButtonExecute
	End Sub

	''' <summary> Liefert die Caption von sog. SpecialButtons. </summary>
	''' <remarks> IMMER nach Auswahl vor dem setzen des Datenblattes. </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub SpecialButtonGetCaption(ByVal ctlInfo As Developer.IGcfControlInfo, ByRef caption As String) Handles KarteiBl.SpecialButtonGetCaption
	End Sub

	''' <summary> Liefert die Enabled Eigenschaft von sog. SpecialButtons. </summary>
	''' <remarks> IMMER nach Auswahl vor dem setzen des Datenblattes. </remarks>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub SpecialButtonGetEnabled(ByVal ctlInfo As Developer.IGcfControlInfo, ByRef enabled As Boolean) Handles KarteiBl.SpecialButtonGetEnabled
	End Sub

	''' <summary> Wird nach Klick auf einen Sonder-Linken-Link ausgelöst. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub SpecialSelectExecute(ByVal specialLink As String, _
	   ByVal selectionName As String) Handles KarteiBl.SpecialSelectExecute
	End Sub

	''' <summary> Liefert den Namen der Sachdatentabelle, die durch das entsprechende SpradtSonderSpezLink
	''' Feld referenziert ist. </summary>
	''' <datecreated>2009-06-30</datecreated>
	''' <dateupdated>2009-10-05</dateupdated>
	''' <version>2.00.001</version>
	Protected Overridable Sub SpecialSelectGetNachTab(ByVal specialLink As String, _
	  ByRef nachTabName As String) Handles KarteiBl.SpecialSelectGetNachTab
	End Sub

End Class
