' Holds the layout settings of the search dialog: field orientation, optional width and height,
' and whether the operator input gets a border. Each setter raises PropertyChanged with its
' property name. SearchData re-raises these changes as its own Layout change when the object was
' assigned through its setter. ExpandableObject lets the property grid unfold it, with ToString
' giving the summary.
Imports System.ComponentModel
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace Types.Search
<ExpandableObject()>
Public Class Layout
    Inherits NotifyChanged

#Region "Eigenschaften"


    ''' <summary>
    ''' The orientation is not nullable, so it always has a value and ToString always shows it.
    ''' </summary>
    Private _searchLayoutType As SearchLayoutType
    ''' <summary>
    ''' Die Ausrichtung der Suchfelder in der Suche
    ''' </summary>
    <DisplayName("Ausrichtung")>
    <PropertyOrder(1)>
    Public Property LayoutType As SearchLayoutType
        Get
            Return _searchLayoutType
        End Get
        Set(value As SearchLayoutType)
            _searchLayoutType = value
            RaisePropertyChanged("LayoutType")
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no width is configured; ToString then leaves the width out.
    ''' </summary>
    Private _width As Integer?
    ''' <summary>
    ''' Die Breite des Suchdialogs
    ''' </summary>
    <DisplayName("Dialogbreite")>
    <PropertyOrder(2)>
    Public Property Width As Integer?
        Get
            Return _width
        End Get
        Set(value As Integer?)
            _width = value
            RaisePropertyChanged("Width")
        End Set
    End Property

    Private _height As Integer?
    ''' <summary>
    ''' Die Höhe des Suchdialogs in Pixel
    ''' </summary>
    <DisplayName("Dialoghöhe")>
    <PropertyOrder(3)>
    Public Property Height As Integer?
        Get
            Return _height
        End Get
        Set(value As Integer?)
            _height = value
            RaisePropertyChanged("Height")
        End Set
    End Property

    Private _searchOperatorHasBorder As Boolean?
    ''' <summary>
    ''' Soll der Eingabebereich des Suchoperators mit einem Rahmen versehen werden?
    ''' </summary>
    <DisplayName("Suchoperator mit Rahmen")>
    <PropertyOrder(4)>
    Public Property SearchOperatorHasBorder As Boolean?
        Get
            Return _searchOperatorHasBorder
        End Get
        Set(value As Boolean?)
            _searchOperatorHasBorder = value
            RaisePropertyChanged("SearchOperatorHasBorder")
        End Set
    End Property

#End Region

#Region "Nicht-Overrides"

    ''' <summary>
    ''' Example: Width 800 and Height Nothing give "Ausrichtung: " plus the enum name, followed by
    ''' ", Breite: 800" and no height part. SearchOperatorHasBorder never appears in the text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return [String].Format("Ausrichtung: {0}{1}{2}", LayoutType.ToString(),
                               If(Width.HasValue, [String].Format(", Breite: {0}", Width), ""),
                               If(Height.HasValue, [String].Format(", Höhe: {0}", Height), ""))

    End Function
#End Region
End Class
End Namespace
