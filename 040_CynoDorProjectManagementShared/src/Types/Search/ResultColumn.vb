' A column shown in the search result; it adds only a Visible flag to the shared column
' definition.
Imports System.ComponentModel

Namespace Types.Search
Public Class ResultColumn
    Inherits ColumnBase

    Private _visible As Boolean
    ''' <summary>
    ''' Soll die Spalte sichtbar sein
    ''' </summary>
    <DisplayName("Sichtbar")>
    Public Property Visible As Boolean
        Get
            Return _visible
        End Get
        Set(value As Boolean)
            _visible = value
            RaisePropertyChanged("Visible")
        End Set
    End Property

    ''' <summary>
    ''' The base constructor runs first and sets the data type to String; Visible then defaults to
    ''' True, so a column is shown unless it is explicitly hidden.
    ''' </summary>
    Public Sub New()
        Visible = True
    End Sub
End Class
End Namespace
