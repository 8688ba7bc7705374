' A table in the result definition; its ResultColumns collection is created with the instance, so
' it starts empty rather than Nothing.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports CynoDor.Data

Namespace Types.Search
Public Class ResultTable
    Inherits TableBase

    ''' <summary>
    ''' Ergebnisspalten der Tabelle
    ''' </summary>
    <DisplayName("Ergebnisspalten")>
    Public Property ResultColumns As New ObservableCollection(Of ResultColumn)

End Class
End Namespace
