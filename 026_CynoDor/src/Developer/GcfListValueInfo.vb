' Wraps one list-value row, which holds a text Value for a control (ControlID) and a Sort number
' for its position. Empty number cells read as 0, and the setters write the cells directly.
Imports CynoDor.Data
Imports System.Data
Namespace Developer
''' <summary>
''' Kapselt den Zugriff auf ListWerte-Konfigurations-Daten
''' </summary>
Public Class GcfListValueInfo : Inherits GcfInfo

    Public Sub New(ByRef cfgRow As DataRow)
        MyBase.New(cfgRow)
    End Sub
#Region "Public Properties"
    Public Property ControlID As Long
        Get
            Return GetLongValue("ControlID")
        End Get
        Set(ByVal value As Long)
            _row.Item("ControlID") = value
        End Set
    End Property
    Public Property Sort As Long
        Get
            Return GetLongValue("Sort")
        End Get
        Set(ByVal value As Long)
            _row.Item("Sort") = value
        End Set
    End Property
    ''' <summary>
    ''' Read through DataTools.GetTrimmedRecValueS, so surrounding spaces in the cell do not appear
    ''' in the value.
    ''' </summary>
    Public Property Value As String
        Get
            Return DataTools.GetTrimmedRecValueS(_row, "Value")
        End Get
        Set(ByVal value As String)
            _row.Item("Value") = value
        End Set
    End Property
#End Region
End Class
End Namespace
