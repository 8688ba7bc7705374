' Wraps one table-definition row: the table name, its key column, a SelectBy text, a table type,
' the MinZoom value and the ShowSelection flag. Text cells are read trimmed, an empty number or
' flag cell reads as 0 or False, and the setters write the cells directly.
Imports CynoDor.Data
Imports System.Data
Namespace Developer
''' <summary>
''' Kapselt den Zugriff auf Tabellen-Konfigurations-Daten
''' </summary>
Public Class GcfTabellenDefinitionInfo : Inherits GcfInfo
    Public Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub
    Public Property Tabelle As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Tabelle")
        End Get
        Set(ByVal value As String)
            _row.Item("Tabelle") = value
        End Set
    End Property
    Public Property SchluesselSpalte As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "SchluesselSpalte")
        End Get
        Set(ByVal value As String)
            _row.Item("SchluesselSpalte") = value
        End Set
    End Property
    Public Property SelectBy As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "SelectBy")
        End Get
        Set(ByVal value As String)
            _row.Item("SelectBy") = value
        End Set
    End Property
    Public Property MinZoom As Integer
        Get
            ' The cell is read as a Long and narrowed with CInt, which throws an OverflowException
            ' for values outside the Integer range.
            Return CInt(GetLongValue("MinZoom"))
        End Get
        Set(ByVal value As Integer)
            _row.Item("MinZoom") = value
        End Set
    End Property
    Public Property ShowSelection As Boolean
        Get
            Return GetBooleanValue("ShowSelection")
        End Get
        Set(ByVal value As Boolean)
            _row.Item("ShowSelection") = value
        End Set
    End Property

    Public Property TabellenTyp As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "TabellenTyp")
        End Get
        Set(ByVal value As String)
            _row.Item("TabellenTyp") = value
        End Set
    End Property
End Class
End Namespace
