' Root of a search configuration: name, layout and advanced settings, and the search and result
' table collections. Changes inside the collections are re-raised as PropertyChanged of the owning
' property. So are changes inside Layout or Advanced objects assigned through their setters, which
' lets one listener on this object see them all. Deserialize and Serialize convert the whole graph
' to and from XML with XmlSerializer under the root element SearchData. Failures are logged and
' give Nothing.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports CynoDor.Data
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace Types.Search
<XmlRoot("SearchData")>
<DisplayName("Suchkonfiguration")>
Public Class SearchData
    Inherits NotifyChanged

#Region "Felder"

    Private _name As String
    Private _searchLayout As Layout
    Private _advanced As Advanced

#End Region

#Region "New"

    Public Sub New()
        _tables = New ObservableCollection(Of SearchTable)
        ' The lambda ignores the event arguments, so any add, remove or replace raises "Tables";
        ' the handler is attached to the collection created here.
        AddHandler _tables.CollectionChanged, Sub() RaisePropertyChanged("Tables")
        _resultTables = New ObservableCollection(Of ResultTable)
        AddHandler _resultTables.CollectionChanged, Sub() RaisePropertyChanged("ResultTables")
    End Sub

#End Region

#Region "Eigenschaften"

    ''' <summary>
    ''' Name der Suche
    ''' </summary>
    <PropertyOrder(0)>
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    ''' <summary>
    ''' Art der Anzeige
    ''' </summary>
    <ExpandableObject>
    <PropertyOrder(1)>
    <DisplayName("Darstellung")>
    Public Property Layout As Layout
        Get
            ' Created on first read, so the getter never returns Nothing; setting Layout to
            ' Nothing only clears it until the next read.
            If _searchLayout Is Nothing Then
                _searchLayout = New Layout()
            End If
            Return _searchLayout
        End Get
        Set(value As Layout)
            ' Detaches from the previous Layout first, so a replaced object no longer raises
            ' Layout changes on this instance, and then attaches to the new one.
            If _searchLayout.IsNotNull Then
                RemoveHandler _searchLayout.PropertyChanged, AddressOf LayOutChanged
            End If
            _searchLayout = value
            If _searchLayout.IsNotNull Then
                AddHandler _searchLayout.PropertyChanged, AddressOf LayOutChanged
            End If
            RaisePropertyChanged("Layout")
        End Set
    End Property

    ''' <summary>
    ''' Weitere Parameter
    ''' </summary>
    <ExpandableObject>
    <PropertyOrder(2)>
    <DisplayName("Erweitert")>
    Public Property Advanced As Advanced
        Get
            ' Same lazy creation as Layout, so the getter never returns Nothing.
            If _advanced Is Nothing Then
                _advanced = New Advanced()
            End If
            Return _advanced
        End Get
        Set(value As Advanced)
            ' Same handler swap as Layout, using AdvancedChanged.
            If _advanced.IsNotNull Then
                RemoveHandler _advanced.PropertyChanged, AddressOf AdvancedChanged
            End If
            _advanced = value
            If _advanced.IsNotNull Then
                AddHandler _advanced.PropertyChanged, AddressOf AdvancedChanged
            End If
            RaisePropertyChanged("Advanced")
        End Set
    End Property


    Private _tables As ObservableCollection(Of SearchTable)
    ''' <summary>
    ''' Definition der Suchtabellen
    ''' </summary>
    <DisplayName("Suchtabellen")>
    <PropertyOrder(2)>
    Public Property Tables As ObservableCollection(Of SearchTable)
        Get
            Return _tables
        End Get
        Set(value As ObservableCollection(Of SearchTable))
            ' Stores the given collection as is; only the constructor attaches a CollectionChanged
            ' handler.
            _tables = value
            RaisePropertyChanged("Tables")
        End Set
    End Property

    Private _resultTables As ObservableCollection(Of ResultTable)
    ''' <summary>
    ''' Definiton der Ergebnistabellen
    ''' </summary>
    <DisplayName("Ergebnistabellen")>
    <PropertyOrder(3)>
    Public Property ResultTables As ObservableCollection(Of ResultTable)
        Get
            Return _resultTables
        End Get
        Set(value As ObservableCollection(Of ResultTable))
            _resultTables = value
            RaisePropertyChanged("ResultTables")
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' Layoutänderungen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub LayOutChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Collapses every inner property name into "Layout", so listeners learn that the layout
        ' changed but not which setting.
        RaisePropertyChanged("Layout")
    End Sub
    ''' <summary>
    ''' Advanceded-Änderungen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub AdvancedChanged(sender As Object, e As PropertyChangedEventArgs)
        RaisePropertyChanged("Advanced")
    End Sub

#End Region

#Region "Serialisierung"

    ''' <summary>
    ''' Erzeugt aus einem XML-String ein Objekt Search
    ''' </summary>
    ''' <param name="xmlstring"><see cref="SearchData"/>-Daten als XML-String</param>
    ''' <returns>Erzeugtes <see cref="SearchData"/></returns>
    Public Shared Function Deserialize(xmlstring As String) As SearchData

        Dim searchEntry As SearchData = Nothing
        ' Nothing or an empty string returns Nothing without parsing.
        If Not String.IsNullOrEmpty(xmlstring) Then
            ' The text must begin with "<"; leading whitespace or any other first character also
            ' yields Nothing.
            If xmlstring.StartsWith("<") Then
                Using sr As StringReader = New StringReader(xmlstring)
                    Using xtr As XmlTextReader = New XmlTextReader(sr)
                        ' A document carrying a DTD makes the reader throw, and with no resolver
                        ' set no external resources are loaded. Such errors surface during
                        ' Deserialize and land in the Catch below.
                        xtr.DtdProcessing = DtdProcessing.Prohibit
                        xtr.XmlResolver = Nothing
                        Try
                            ' The serializer is built for SearchData, so the root element has to
                            ' be SearchData, as set by XmlRoot.
                            Dim xser As XmlSerializer = New XmlSerializer(GetType(SearchData))
                            searchEntry = CType(xser.Deserialize(xtr), SearchData)
                        Catch ex As Exception
                            ' The exception is logged and searchEntry stays Nothing, so callers
                            ' see only Nothing on any failure.
                            ApplicationInfo.GetInfo.Protocol.Write(ex)
                        End Try
                    End Using
                End Using
            End If
        End If
        Return searchEntry
    End Function

    ''' <summary>
    ''' Serialisiert das Objekt
    ''' </summary>
    ''' <returns>XML-String</returns>
    Public Function Serialize() As String
        ' StringWriter reports UTF-16 as its encoding, so the XML declaration written here names
        ' utf-16.
        Using sr As StringWriter = New StringWriter
            Try
                Dim xser As XmlSerializer = New XmlSerializer(GetType(SearchData))
                xser.Serialize(sr, Me)
                ' Returning inside Using still disposes the writer, after its text has been taken.
                Return sr.ToString
            Catch ex As Exception
                ApplicationInfo.GetInfo.Protocol.Write(ex)
            End Try
            ' Reached only after a logged exception.
            Return Nothing
        End Using
    End Function

#End Region

End Class
End Namespace
