' Wraps one row that links two tables through a key column on each side, with a connection type
' and an interlink text. The lookup methods take the name of one side's table and return the other
' table, the other side's key, or that side's own key. They raise an exception when the name
' matches neither side.
Imports CynoDor.Data
Imports System.Data
Namespace Developer
''' <summary>
''' Kapselt den Zugriff auf Dialog-Verbindungs-Konfigurations-Daten
''' </summary>
Public Class GcfLinkInfo : Inherits GcfInfo
    Public Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub
#Region "Public Properties"
    ''' <summary>
    ''' Setters write the cells directly. Typ, Tabelle1, Schluessel1, Tabelle2 and Schluessel2 map
    ''' to the Verbindung, Tab1, Link1, Tab2 and Link2 columns.
    ''' </summary>
    Public Property ID As Long
        Get
            Return GetLongValue("ID")
        End Get
        Set(ByVal value As Long)
            _row.Item("ID") = value
        End Set
    End Property
    Public Property Typ As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Verbindung")
        End Get
        Set(ByVal value As String)
            _row.Item("Verbindung") = value
        End Set
    End Property
    Public Property Tabelle1 As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Tab1")
        End Get
        Set(ByVal value As String)
            _row.Item("Tab1") = value
        End Set
    End Property
    Public Property Schluessel1 As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Link1")
        End Get
        Set(ByVal value As String)
            _row.Item("Link1") = value
        End Set
    End Property
    Public Property Tabelle2 As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Tab2")
        End Get
        Set(ByVal value As String)
            _row.Item("Tab2") = value
        End Set
    End Property
    Public Property Schluessel2 As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Link2")
        End Get
        Set(ByVal value As String)
            _row.Item("Link2") = value
        End Set
    End Property
    Public Property InterLink As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "interlink")
        End Get
        Set(ByVal value As String)
            _row.Item("interlink") = value
        End Set
    End Property
    ''' <summary>
    ''' An empty or null cell reads False. Other text is converted with CBool, so it must be
    ''' True or False or a number.
    ''' </summary>
    Public Property KeineLoeschweitergabe As Boolean
        Get
            Dim s As String = DataTools.GetTrimmedRecValueS(_row, "KeineLoeschWeitergabe")
            Return s.Length > 0 AndAlso CBool(s)
        End Get
        Set(ByVal value As Boolean)
            _row.Item("KeineLoeschWeitergabe") = value
        End Set
    End Property
#Region "Methoden für Links"
    ''' <summary>
    ''' Tabelle1 is checked first, so if both sides name the same table, Tabelle2 is returned.
    ''' </summary>
    Public Function GetOtherTable(tableName As String) As String
        If Tabelle1.IsEqual(tableName, True) Then Return Tabelle2
        If Tabelle2.IsEqual(tableName, True) Then Return Tabelle1
        Throw New Exception(tableName & " existiert nicht in LinkID=" & ID & ".")
    End Function
    ''' <summary>
    ''' Returns the key of the opposite side. With Tab1 "Kunde", Link1 "KdNr", Tab2 "Auftrag" and
    ''' Link2 "KundeNr", GetOtherKey("Auftrag") gives "KdNr".
    ''' </summary>
    Public Function GetOtherKey(tableName As String) As String
        If Tabelle1.IsEqual(tableName, True) Then Return Schluessel2
        If Tabelle2.IsEqual(tableName, True) Then Return Schluessel1
        Throw New Exception(tableName & " existiert nicht in LinkID=" & ID & ".")
    End Function

    ''' <summary>
    ''' Returns the key of the side that matches tableName. With the example above,
    ''' GetKey("Auftrag") gives "KundeNr".
    ''' </summary>
    Public Function GetKey(tableName As String) As String
        If Tabelle1.IsEqual(tableName, True) Then Return Schluessel1
        If Tabelle2.IsEqual(tableName, True) Then Return Schluessel2
        Throw New Exception(tableName & " existiert nicht in LinkID=" & ID & ".")
    End Function
#End Region
#End Region
End Class
End Namespace
