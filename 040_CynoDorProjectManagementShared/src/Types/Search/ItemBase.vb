' Shared base for search tables and columns that adds a name and a display label, raising
' PropertyChanged on each change. Label falls back to Name, and ToString returns Name.
Imports System.ComponentModel
Imports CynoDor.Data
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace Types.Search
Public Class ItemBase
    Inherits NotifyChanged

#Region "Felder"

    Private _name As String
    Private _label As String

#End Region

#Region "Eigenschaften"

    ''' <summary>
    ''' Name der Suchtabelle
    ''' </summary>
    <PropertyOrder(1)>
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
    ''' Beschriftung der Spalte
    ''' </summary>
    <DisplayName("Beschriftung")>
    <PropertyOrder(2)>
    Public Property Label As String
        Get
            ' When the stored label counts as empty, the getter returns Name instead. Setting
            ' Label to an empty string therefore shows the name again, while the field keeps what
            ' was set.
            Return If(_label.IsEmpty, Name, _label)
        End Get
        Set(value As String)
            _label = value
            RaisePropertyChanged("Label")
        End Set
    End Property

#End Region

#Region "Nicht-Overridables"


    Public Overrides Function ToString() As String
        Return Name
    End Function

#End Region

End Class
End Namespace
