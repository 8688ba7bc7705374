#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.Access
Imports CynoDor.Data.SqlServer
Imports CynoDor.Developer.Extensions
Imports CynoDor.Developer.PlugIn
Imports CynoDor.Extensions
Imports CynoDor.Forms
Imports CynoDor.Gis
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Objektgestaltung
Imports CynoDor.Project.Management
Imports CynoDor.Project.Management.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Res
Imports CynoDor.My.Resources
#End Region

Namespace Developer
Partial Public Class KarteiBL
Implements IKarteiBl

#Region "Events"

#End Region

#Region "Properties"

    Private Property MapId As String
    Private ReadOnly Property KarteiPlugInFactory As PlugInFactory
        Get
            ' Created on first access with this instance as its owner, and reused after that.
            If _karteiPlugInFactory.IsNull = True Then
                _karteiPlugInFactory = New PlugInFactory(Me)
            End If
            Return _KarteiPlugInFactory
        End Get
    End Property
    Private Property SyncReadonly As Boolean ' wir schreiben beim Synchronisieren (ersichtlich Pictures, Strings); somit ist es Schreibgeschützt gegen Änderungen
    Private Property KarteiDataSet As DataSet


    Private Property ObjektgestaltungBL As ObjektgestaltungBL ' wird Benötigt um durch Farben die Textsuche anzuzeigen

    Private Property AppLockInit As Boolean

    Private Property AppLockFetch As Boolean


    Public ReadOnly Property MainGis() As IGisMain Implements IKarteiBl.MainGis
        Get
            Return _MainGIS
        End Get
    End Property

    Public ReadOnly Property ApplicationGis() As IGisApplication Implements IKarteiBl.ApplicationGis
        Get
            Return MainGis.GisApplication
        End Get
    End Property

    Public ReadOnly Property DataGis() As IGisData Implements IKarteiBl.DataGis
        Get
            Return MainGis.GisData
        End Get
    End Property

    Public ReadOnly Property MiDataGIS() As CynoDor.Gis.MapInfo.Data Implements IKarteiBl.MiDataGIS
        Get
            ' Converted from GisData on every access rather than stored.
            Return MainGis.GisData.ToMIDataGis
        End Get
    End Property


    Public Property MultiEditorBoxBL As MultiEditorBoxBL Implements IKarteiBl.MultiEditorBoxBL
        Get
            Return _MultiEditorBoxBL
        End Get
        Set(ByVal Value As MultiEditorBoxBL)
            _MultiEditorBoxBL = Value
        End Set
    End Property

    Public Property AppLockSave() As Boolean Implements IKarteiBl.AppLockSave


    Public Property AppLockBase() As Boolean Implements IKarteiBl.AppLockBase

    Public Property EntryDialogLevel() As Integer Implements IKarteiBl.EntryDialogLevel


    Public Property ObjectHasChanged() As Boolean Implements IKarteiBl.ObjectHasChanged


    ' Die Dialogdaten wurden im BackofficeForm hinzugefügt (DialogAUFNEU) -> Scrollen erlauben
    Public Property AddNewDialogBoxData() As Boolean Implements IKarteiBl.AddNewDialogBoxData

    Public Property DlgClose() As Boolean Implements IKarteiBl.DlgClose

    Private ReadOnly Property ComputerName As String
        Get
            ' Read once from the machine name and cached, and read again only while the cached
            ' value is empty.
            If String.IsNullOrEmpty(_computerName) Then
                _computerName = Environment.MachineName
            End If
            Return _ComputerName
        End Get
    End Property

    Private Property UpdateFunctionsBL As UpdateFunctionsBL

#End Region

#Region "Felder"

    Friend Property ParentSelNameManager As SelectionManager

    Public ReadOnly Property SelectionNameManager As SelectionManager Implements IKarteiBl.SelectionNameManager
        Get
            Return _SelectionNameManager
        End Get
    End Property

    Friend ReadOnly Property FunctionSelNameManager As SelectionManager
        Get
            Return _FunctionSelNameManager
        End Get
    End Property

    Private Property NoDialogOpenUpdate As Boolean

    Private Property VollLizenz() As Boolean

    Friend Property HistoryBL As HistoryBL

    Public Property HasHistory() As Boolean

    Friend Property DataGisCommitted() As Boolean

    ' Gibt zurück ob Karte angezeigt oder in MapDesktop geladen werden kann
    ' false -> wenn keine Tabelle oder Grafiktabelle vorhanden ist oder wenn diese nicht Mappebar ist
    Public ReadOnly Property ShowInMapIsActive() As Boolean Implements IKarteiBl.ShowInMapIsActive
        Get
            ' The main table decides first and the graphics table is only a fallback. Empty names
            ' are skipped before DataGis.Table is called with them.
            If DlgInfo.Tabelle.IsNotEmpty AndAlso DataGis.Table(DlgInfo.Tabelle).Mappable Then
                Return True
            ElseIf DlgInfo.Grafiktabelle.IsNotEmpty AndAlso DataGis.Table(DlgInfo.Grafiktabelle).Mappable Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property ShowInMapAllIsActive() As Boolean Implements IKarteiBl.ShowInMapAllIsActive
        Get
            ' Showing all records on the map needs more than one record and a mappable table.
            If Me.DataCount > 1 Then
                Return ShowInMapIsActive
            Else
                Return False
            End If
        End Get
    End Property


    Public ReadOnly Property Title() As String Implements IKarteiBl.Title
        Get
            Dim count As Integer = Me.DataCount
            ' DataPosition is zero-based, so one is added for display. With DataPosition 2 and 5
            ' rows the title reads "Name  (3 / 5)".
            Dim position As Integer = Me.DataPosition + 1

            Dim myTitle As String = Nothing

            If myTitle Is Nothing Then
                ' An empty Titel falls back to the table name.
                If Me.DlgInfo.Titel <> "" Then
                    myTitle = Me.DlgInfo.Titel
                Else
                    myTitle = Me.DlgInfo.Tabelle
                End If
            End If

            ' Only a single record at the first position shows the bare title. With a count of 0
            ' the suffix still appears, as "(1 / 0)".
            If count = 1 AndAlso position = 1 Then
                Return myTitle
            Else
                Return String.Format("{0}  ({1} / {2})", myTitle, position, count)
            End If
        End Get
    End Property

    Friend ReadOnly Property ShowInMapButtonsVisible As Boolean
        Get
            ' Enabled wenn Haupttabelle mappable ist
            If DataGis.Table(DlgInfo.Tabelle).Open Then

                If DataGis.Table(DlgInfo.Tabelle).Mappable Then
                    Return True
                End If
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Aktuelle Position beim Blättern (wird als Speicherort für die Blätterposition verwendet)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataPosition() As Integer Implements IKarteiBl.DataPosition
        Get
            Return _dataPosition
        End Get
    End Property

    ''' <summary>
    ''' Anzahl der vorhanden Datensätze
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataCount() As Integer Implements IKarteiBl.DataCount
        Get
            ' The row count of the main selection is read again on every call, so later row
            ' changes show here.
            Dim rowCount As Integer

            If rowCount = Nothing Then
                rowCount = DataGis.Table(GetSelectionNameMain()).Rows.Count
            End If
            Return rowCount
        End Get
    End Property

    ' Eigenschaft dient zum Merken der Verzeichnistiefe
    Public Property DialogLevel() As Integer Implements IKarteiBl.DialogLevel


#Region "GCF"

    ' Da wir eine Karteile lesen  feuert Gcf.RefreshSubselection immer wenn ein neuer Satz in der Karteikarte erfasst wird.


    ' Eigenschaft zum Setzen und Abfragen des KarteiDialogInfo
    ' wird zur Steuerung und Identifikation der aktuellen Karteikarte verwendet
    ' wird im MainForm und KarteiKopfForm zur Steuerung des Karteiobjekts verwendet
    Public Property DlgInfo() As GcfDialogInfo Implements IKarteiBl.DlgInfo

    ' Zugriff auf das Karteiobject
    Public ReadOnly Property Gcf As Gcf

    ' Zugriff auf das Karteiobject (Schnittstellenbasis)
    Private ReadOnly Property GcfIF As IGcfInfo Implements IKarteiBl.Gcf 'interface - Version
        Get
            ' Exposes the same Gcf object through the interface type required by IKarteiBl.
            Return Me.Gcf
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements IKarteiBl.IsReadOnly
        Get
            ' The checks run in order and any one of them makes the card read-only. The license is
            ' tested first, so without a full license the table is never looked up.
            If Not VollLizenz Then
                Return True
            ElseIf DlgInfo.NurLesen Then
                Return True
            ElseIf DataGis.Table(DlgInfo.Tabelle).ReadOnly Then
                Return True
            ElseIf SyncReadonly Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ' Sorgt dafür das die Selektionsliste der Applockierung erstellt wird
    Friend Property MustUseApplicationLock() As Boolean

    ' Name der Gerafktabelle um zu lesen ob die Karteikarte eine Grafiktabelle hat 
    ' um den Selektionsnamen der Grafiktabelle zu verwenden 
    Friend ReadOnly Property GetCurrentGraphikTableSelectionName() As String
        Get
            ' Cards without a graphics table use the current selection name instead, so callers
            ' always get a usable selection name.
            If DlgInfo.Grafiktabelle.IsNotEmpty Then
                Return GetSelectionNameCurrentGrafik()
            Else
                Return GetSelectionNameCurrent()
            End If
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
