' Defines a typed table for relation records. Its nineteen columns are added with literal names
' rather than constants. GetRowType and NewRowFromBuilder direct the base DataTable to build
' RelationenRow instances, so NewRow can return that type by casting the base result.
Imports System.Data

Namespace Developer.Data.Tables

    Public Class RelationenTable : Inherits DataTable
        Public Const Name As String = "Relationen"

        Public Sub New()
            TableName = Name

            ' No constants exist for these names, so any code reading the columns must use these
            ' exact strings.
            Columns.Add("Gruppen_id", GetType(Integer))
            Columns.Add("Table_id", GetType(String)).MaxLength = 40
            Columns.Add("id", GetType(Integer))
            Columns.Add("Pfad_id", GetType(Integer))
            Columns.Add("Relation", GetType(String)).MaxLength = 254
            Columns.Add("Tabelle", GetType(String)).MaxLength = 50
            Columns.Add("Style1", GetType(String)).MaxLength = 254
            Columns.Add("Style2", GetType(String)).MaxLength = 254
            Columns.Add("Style3", GetType(String)).MaxLength = 254
            Columns.Add("Style4", GetType(String)).MaxLength = 254
            Columns.Add("Access", GetType(String)).MaxLength = 50
            Columns.Add("Temp_Tabelle", GetType(String)).MaxLength = 254
            Columns.Add("Thematisch", GetType(String)).MaxLength = 254
            Columns.Add("Master", GetType(Boolean))
            Columns.Add("DB_ID", GetType(Integer))
            Columns.Add("DSN", GetType(Integer))
            Columns.Add("GruppenName", GetType(String)).MaxLength = 50
            Columns.Add("DataBasePathID", GetType(String)).SetMaxLength(50, True)
            Columns.Add("Open", GetType(Boolean))


        End Sub

        ''' <summary>
        ''' Returns a detached row, which joins the table only when added to Rows.
        ''' </summary>
        Public Function NewRow() As RelationenRow
            Return CType(MyBase.NewRow, RelationenRow)
        End Function
        Protected Overrides Function GetRowType() As Type
            Return GetType(RelationenRow)
        End Function
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New RelationenRow(builder)
        End Function
    End Class

End Namespace
