' Holds the state and derived properties of a dialog-driven record editor: lazily created helpers,
' access to the GIS layers, selection managers, and flags for locking, history and dialog flow.
' Every GIS-related property reaches the table layer through MainGis, so _MainGIS must be set
' before ApplicationGis, DataGis, MiDataGIS, DataCount or any property that looks up DlgInfo
' tables is read, otherwise they fail with a null reference. Title, the ShowInMap flags and
' IsReadOnly combine the DlgInfo configuration with live table state from DataGis.
Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Developer.AppLock
Imports CynoDor.Developer.Enums
Imports CynoDor.Developer.Events
Imports CynoDor.Developer.PlugIn
Imports CynoDor.Extensions
Imports CynoDor.Gis
Imports CynoDor.Objektgestaltung
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Res
Imports MapInfo.Types

Partial Public Class KarteiBL : Implements IKarteiBl

#Region "Events"

    Public Event CheckBoxExecute As IKarteiBl.CheckBoxExecuteEventHandler Implements IKarteiBl.CheckBoxExecute
    Public Event DialogOK As IKarteiBl.DialogOKEventHandler Implements IKarteiBl.DialogOK
    Public Event DisableNoDialogOpenUpdate As IKarteiBl.DisableNoDialogOpenUpdateEventHandler Implements IKarteiBl.DisableNoDialogOpenUpdate
    Public Event NewSubObjectExecute As IKarteiBl.NewSubObjectExecuteEventHandler Implements IKarteiBl.NewSubObjectExecute
    Public Event NewAutoKeyValueSet As IKarteiBl.NewAutoKeyValueSetEventHandler Implements IKarteiBl.NewAutoKeyValueSet

#End Region

    Private Property MapId As String

    Private ReadOnly Property KarteiPlugInFactory As PlugInFactory
        Get
            ' The factory is built on first access with this instance as its owner and then reused
            ' for later reads.
            If _karteiPlugInFactory.IsNull Then _karteiPlugInFactory = New PlugInFactory(Me)
            Return _karteiPlugInFactory
        End Get
    End Property


    ''' <summary>
    ''' When True, IsReadOnly reports the editor as read-only even with a full license and a
    ''' writable table.
    ''' </summary>
    Private Property SyncReadonly As Boolean 'Read or Write;
    Private Property KarteiDataSet As DataSet
    Private Property ObjektgestaltungBL As ObjektgestaltungBL
    Private Property AppLockInit As Boolean
    Private Property AppLockFetch As Boolean

#Region "MapInfo"

    Private _MainGIS As IGisMain

    Public ReadOnly Property MainGis As IGisMain Implements IKarteiBl.MainGis
        Get
            Return _MainGIS
        End Get
    End Property

    Public ReadOnly Property ApplicationGis As IGisApplication Implements IKarteiBl.ApplicationGis
        Get
            Return MainGis.GisApplication
        End Get
    End Property

    Public ReadOnly Property DataGis As IGisData Implements IKarteiBl.DataGis
        Get
            Return MainGis.GisData
        End Get
    End Property

    Public ReadOnly Property MiDataGIS As Gis.MapInfo.Data
        Get
            Return MainGis.GisData.ToMiDataGis
        End Get
    End Property

#End Region


    Public Property MultiEditorBoxBL As MultiEditorBoxBL
    Public Property AppLockSave As Boolean 'Solange der Speicherprozess läuft diese Property auf true stellen
    Public Property AppLockBase As Boolean 'Wird auf True gesetzt, sobald über die Basis gelockt wird
    Public Property EntryDialogLevel As Integer
    Public Property ObjectHasChanged As Boolean
    Public Property AddNewDialogBoxData As Boolean
    Public Property DlgClose As Boolean


#Region "Private Properties"

    Private ReadOnly Property ComputerName As String
        Get
            ' The machine name is read once and cached, but an empty cached value is looked up
            ' again on the next read.
            If String.IsNullOrEmpty(_computerName) Then _computerName = System.Environment.MachineName
            Return _computerName
        End Get
    End Property

    Private Property UpdateFunctionsBL As UpdateFunctionsBL

#End Region


#Region "Selectionen"

    ''' <summary>
    ''' Unlike the two managers below, which are created together with the instance, this one is
    ''' assigned from outside and may be Nothing.
    ''' </summary>
    Friend Property ParentSelNameManager As SelectionManager
    Public ReadOnly Property SelectionNameManager As New SelectionManager

    Friend ReadOnly Property FunctionSelNameManager As New SelectionManager


#End Region

    Private Property NoDialogOpenUpdate As Boolean

    Private Property VollLizenz As Boolean

    Friend Property HistoryBL As HistoryBL
    Public Property HasHistory As Boolean
    Friend Property DataGisCommitted As Boolean


#Region "Edit - Menü - Funktionen"

#Region "Ansicht"

    Public ReadOnly Property ShowInMapIsActive As Boolean
        Get
            ' The main table is tested first; a table is only looked up when its name is not
            ' empty, so a dialog with neither table configured yields False.
            If DlgInfo.Tabelle.IsNotEmpty AndAlso DataGis.Table(DlgInfo.Tabelle).Mappable Then Return True
            If DlgInfo.Grafiktabelle.IsNotEmpty AndAlso DataGis.Table(DlgInfo.Grafiktabelle).Mappable Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property ShowInMapAllIsActive As Boolean
        Get
            ' With zero or one record there is nothing to page through, so the "show all" option
            ' stays off.
            If DataCount > 1 Then Return ShowInMapIsActive
            Return False
        End Get
    End Property

    Public ReadOnly Property Title As String
        Get
            Dim t As String = Nothing

            If t Is Nothing Then
                ' In VB comparing a Nothing string with "" counts as equal, so a missing title
                ' also falls back to the table name.
                If DlgInfo.Titel <> "" Then
                    t = DlgInfo.Titel
                Else
                    t = DlgInfo.Tabelle
                End If
            End If

            Dim c As Integer = DataCount
            Dim p As Integer = DataPosition + 1

            ' A single record at position 0 shows the bare title; otherwise, for example DataCount
            ' 5 and DataPosition 2, the result is "Title  (3 / 5)".
            If c = 1 AndAlso p = 1 Then
                Return t
            Else
                Return $"{t}  ({p} / {c})"
            End If
        End Get
    End Property

    Friend ReadOnly Property ShowInMapButtonsVisible As Boolean
        Get
            With DataGis
                ' Unlike ShowInMapIsActive, this requires the main table to be open and ignores
                ' the graphic table.
                If .Table(DlgInfo.Tabelle).Open Then
                    If .Table(DlgInfo.Tabelle).Mappable Then Return True
                End If
                Return False
            End With
        End Get
    End Property

#End Region

#End Region

#Region "Funktionen beim Positionswechsel"

    ''' <summary>
    ''' Zero-based; Title adds 1 for display.
    ''' </summary>
    Public ReadOnly Property DataPosition As Integer Implements IKarteiBl.DataPosition
        Get
            Return _dataPosition
        End Get
    End Property


    Private _dataCount As Integer
    Public ReadOnly Property DataCount As Integer Implements IKarteiBl.DataCount
        Get
            ' Zero means "not yet counted", so an empty selection is counted again on every read,
            ' while a non-zero count stays cached for as long as the field holds it.
            If _dataCount = 0 Then _dataCount = DataGis.Table(GetSelectionNameMain).Rows.Count
            Return _dataCount
        End Get
    End Property

#End Region

    Public Property DialogLevel As Integer

    Public Property DlgInfo As GcfDialogInfo

    Public ReadOnly Property Gcf As Gcf

    ''' <summary>
    ''' Explicit interface member exposing the same Gcf instance under the IGcfInfo type.
    ''' </summary>
    Private ReadOnly Property IKarteiBl_Gcf As IGcfInfo Implements IKarteiBl.Gcf
        Get
            Return Me.Gcf
        End Get
    End Property

#Region "Allgemeine Funktionen"


    ''' <summary> Prüfen, ob die geöffnete EditorBox Bearbeitet, bzw. Lesend Bearbeitet werden kann. </summary>
    Public ReadOnly Property IsReadOnly As Boolean
        Get
            With DlgInfo
                ' Any single condition is enough to block editing: no full license, the dialog's
                ' read-only flag, a read-only table, or SyncReadonly.
                Return (Not VollLizenz OrElse
                    .NurLesen OrElse
                    DataGis.Table(.Tabelle).ReadOnly OrElse
                    SyncReadonly)
            End With
        End Get
    End Property

#Region "Selectionsfunktionen"


    ''' <summary> Auswahl der aktuellen Konfiguration Tabelle/Grafiktabelle </summary>
    Friend ReadOnly Property GetCurrentGraphikTableSelectionName As String
        Get
            ' A configured graphic table takes precedence; otherwise the selection of the main
            ' table is used.
            If DlgInfo.Grafiktabelle.IsNotEmpty Then
                Return GetSelectionNameCurrentGrafik()
            Else
                Return GetSelectionNameCurrent()
            End If
        End Get
    End Property


#End Region


#Region "Multi-Anwender"

    Friend Property MustUseApplicationLock As Boolean

#End Region


#End Region

    Private ReadOnly Property IKarteiBl_Globals As IGlobals Implements IKarteiBl.Globals
        Get
            ' The interface member returns the shared Globals.Info object, which is the same for
            ' every KarteiBL instance.
            Return Globals.Info
        End Get
    End Property

End Class
