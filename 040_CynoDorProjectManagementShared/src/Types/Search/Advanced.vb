' Holds optional per-search settings for autocomplete and for re-running or closing the search,
' shown as an expandable node in the Xceed property grid. Every setter stores the value and raises
' PropertyChanged with the property name through NotifyChanged. SearchData re-raises these changes
' as its own Advanced change when the instance was assigned through its setter. All values are
' nullable, so Nothing marks a setting as not configured rather than False or zero.
Imports System.ComponentModel
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace Types.Search
''' <summary>
''' ExpandableObject lets the property grid unfold this object's properties beneath the owning
''' property; ToString supplies the collapsed summary text.
''' </summary>
<ExpandableObject>
Public Class Advanced
    Inherits NotifyChanged

#Region "Eigenschaften"

    ''' <summary>
    ''' Nothing means autocomplete is not configured here; HasValue decides whether ToString
    ''' mentions it.
    ''' </summary>
    Private _autoComplete As Boolean?
    ''' <summary>
    ''' Soll autovervollständigen verwendet werden
    ''' </summary>
    <DisplayName("Autovervollständigen")>
    <Description("Autovervollständigen aktivieren")>
    <PropertyOrder(0)>
    Public Property AutoComplete As Boolean?
        Get
            Return _autoComplete
        End Get
        Set(value As Boolean?)
            _autoComplete = value
            RaisePropertyChanged("AutoComplete")
        End Set
    End Property

    Private _autoCompleteMinSearchTermLength As Integer?
    ''' <summary>
    ''' Minimale Länge des zu Suchenden Parameters
    ''' </summary>
    <DisplayName("Autoverv. min. Länge")>
    <Description("Autovervollständigen: Minimale Suchparameterlänge")>
    <PropertyOrder(1)>
    Public Property AutoCompleteMinSearchTermLength As Integer?
        Get
            Return _autoCompleteMinSearchTermLength
        End Get
        Set(value As Integer?)
            _autoCompleteMinSearchTermLength = value
            RaisePropertyChanged("AutoCompleteMinSearchTermLength")
        End Set
    End Property

    ''' <summary>
    ''' Milliseconds; as an Integer? an unset delay stays Nothing instead of becoming 0.
    ''' </summary>
    Private _autoCompleteDelay As Integer?
    ''' <summary>
    ''' Zu wartende Zeit in ms nach jedem Keystroke bis der Suchvorschlag aktualisiert wird
    ''' </summary>
    <DisplayName("Autoverv. Verzögerung")>
    <Description("Autovervollständigen: Vorschläge verzögert aktualisieren (ms)")>
    <PropertyOrder(2)>
    Public Property AutoCompleteDelay As Integer?
        Get
            Return _autoCompleteDelay
        End Get
        Set(value As Integer?)
            _autoCompleteDelay = value
            RaisePropertyChanged("AutoCompleteDelay")
        End Set
    End Property

    ''' <summary>
    ''' This setting is not part of the ToString summary.
    ''' </summary>
    Private _autoCompleteMaxResults As Integer?
    ''' <summary>
    ''' Maximale anzahl von Suchvorschlägen
    ''' </summary>
    <DisplayName("Autoverv. Ergebnisanzahl")>
    <Description("Autovervollständigen: Maximale Anzahl Ergebnisse")>
    Public Property AutoCompleteMaxResults As Integer?
        Get
            Return _autoCompleteMaxResults
        End Get
        Set(value As Integer?)
            _autoCompleteMaxResults = value
            RaisePropertyChanged("AutoCompleteMaxResults")
        End Set
    End Property

    Private _searchOnClear As Boolean?
    ''' <summary>
    ''' Soll nach dem Löschen aller Suchfelder automatisch neu gesucht werden?
    ''' </summary>
    <Description("Automatisch neu Suchen nach Löschen eines Suchparameters")>
    <PropertyOrder(3)>
    Public Property SearchOnClear As Boolean?
        Get
            Return _searchOnClear
        End Get
        Set(value As Boolean?)
            _searchOnClear = value
            RaisePropertyChanged("SearchOnClear")
        End Set
    End Property

    ''' <summary>
    ''' SearchOnClear, CloseOnFilecard and CloseOnShowInMap all carry PropertyOrder(3), so the order
    ''' attribute does not separate them.
    ''' </summary>
    Private _closeOnFilecard As Boolean?
    ''' <summary>
    ''' Soll die Suche automatisch geschlossen werden, wenn eine Karteikarte geöffnet wird?
    ''' </summary>
    <Description("Beim Öffnen der Karteikarte die Suche schließen")>
    <PropertyOrder(3)>
    Public Property CloseOnFilecard As Boolean?
        Get
            Return _closeOnFilecard
        End Get
        Set(value As Boolean?)
            _closeOnFilecard = value
            RaisePropertyChanged("CloseOnFilecard")
        End Set
    End Property

    Private _closeOnShowInMap As Boolean?
    ''' <summary>
    ''' Soll die Suche automatisch geschlossen werden, wenn ein Objekt in der Karte angezeigt wird?
    ''' </summary>
    <Description("Beim Zeigen in der Karte die Suche schließen")>
    <PropertyOrder(3)>
    Public Property CloseOnShowInMap As Boolean?
        Get
            Return _closeOnShowInMap
        End Get
        Set(value As Boolean?)
            _closeOnShowInMap = value
            RaisePropertyChanged("CloseOnShowInMap")
        End Set
    End Property

#End Region

#Region "Nicht-Overrides"

    ''' <summary>
    ''' Lists only settings that have a value, always in the order autocomplete, delay, minimum
    ''' length, search on clear; the two close options and the maximum result count never appear.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Starts empty, so with nothing configured the result is an empty string.
        Dim s As String = ""
        ' Example: AutoComplete True and AutoCompleteDelay 300 with the rest Nothing gives
        ' "Autoverv.: True Verzög.: 300 ", ending in a space because every part ends in one.
        If AutoComplete.HasValue Then s += [String].Format("Autoverv.: {0} ", AutoComplete.GetValueOrDefault)
        If AutoCompleteDelay.HasValue Then s += [String].Format("Verzög.: {0} ", AutoCompleteDelay.GetValueOrDefault)
        If AutoCompleteMinSearchTermLength.HasValue Then s += [String].Format("min. Länge: {0} ", AutoCompleteMinSearchTermLength.GetValueOrDefault)
        If SearchOnClear.HasValue Then s += [String].Format("Autosuche bei Löschen: {0} ", SearchOnClear.GetValueOrDefault)
        Return s
    End Function

#End Region

End Class
End Namespace
