' Common base for the configuration wrappers. It holds the wrapped DataRow and reads typed cell
' values, with a DBNull cell returned as 0 or False and any other value converted with CLng, CInt,
' CByte or CBool. Those conversions throw when the stored value is out of range or cannot be
' converted.
Imports CynoDor.Data
Imports System.Data

Namespace Developer
''' <summary>
''' Kapselt den Zugriff auf Developer-Konfigurations-Daten
''' </summary>
Public MustInherit Class GcfInfo

    Friend ReadOnly _row As DataRow
    Friend Sub New(ByRef cfgRow As DataRow)
        _row = cfgRow
    End Sub

#Region "Common DataRow Functions"
    Friend Function GetLongValue(columnName As String) As Long
        If _row.IsNull(columnName) Then Return 0
        Return CLng(_row.Item(columnName))
    End Function

    Friend Function GetIntegerValue(columnName As String) As Integer
        If _row.IsNull(columnName) Then Return 0
        Return CInt(_row.Item(columnName))
    End Function

    Friend Function GetByteValue(columnName As String) As Byte
        If _row.IsNull(columnName) Then Return 0
        Return CByte(_row.Item(columnName))
    End Function

    Friend Function GetBooleanValue(columnName As String) As Boolean
        If _row.IsNull(columnName) Then Return False
        Return CBool(_row.Item(columnName))
    End Function
#End Region

    ''' <summary>
    ''' DataRow.Delete removes a newly added row outright, while other rows are only marked Deleted
    ''' until changes are accepted.
    ''' </summary>
    Friend Sub Delete()
        _row.Delete()
    End Sub

End Class

End Namespace
