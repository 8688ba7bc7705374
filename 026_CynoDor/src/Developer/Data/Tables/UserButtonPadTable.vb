' Defines a typed DataTable with a fixed schema for button pad settings: name, dock, position,
' width, visibility, status and order. The three row members work together so that rows made
' through NewRow or through the table's internal row building are UserButtonPadRow instances.
Namespace Developer.Data.Tables
Public Class UserButtonPadTable
    Inherits DataTable

    Public Const Name As String = "UserButtonPad"

    Public Sub New()

        TableName = Name

        Columns.Add(New DataColumn("Pad_Name", GetType(String)) With {.MaxLength = 50})
        Columns.Add(New DataColumn("Pad_Dock", GetType(Integer)))
        Columns.Add(New DataColumn("Pad_X", GetType(Double)))
        Columns.Add(New DataColumn("Pad_Y", GetType(Double)))
        Columns.Add(New DataColumn("Pad_Width", GetType(Integer)))
        Columns.Add(New DataColumn("Pad_Show", GetType(Boolean)))
        Columns.Add(New DataColumn("Status", GetType(Boolean)))
        Columns.Add(New DataColumn("TableOrder", GetType(Integer)))

    End Sub

    ''' <summary>
    ''' Shadows the base NewRow so callers get the typed row without a cast; the cast succeeds
    ''' because NewRowFromBuilder below builds that type.
    ''' </summary>
    Public Shadows Function NewRow() As UserButtonPadRow
        Return CType(MyBase.NewRow, UserButtonPadRow)
    End Function

    Protected Overrides Function GetRowType() As Type
        Return GetType(UserButtonPadRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
        Return New UserButtonPadRow(builder)
    End Function

End Class
End Namespace
