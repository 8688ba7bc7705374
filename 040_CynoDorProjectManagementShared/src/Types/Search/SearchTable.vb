Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports CynoDor.Data

Namespace Types.Search
''' <summary>
''' Table to search in. SearchColumns is created with the instance, so it is not Nothing unless it
''' is replaced.
''' </summary>
Public Class SearchTable
    Inherits TableBase

    ''' <summary>
    ''' Suchspalten der Tabelle
    ''' </summary>
    <DisplayName("Suchspalten")>
    Public Property SearchColumns As New ObservableCollection(Of SearchColumn)

End Class
End Namespace
