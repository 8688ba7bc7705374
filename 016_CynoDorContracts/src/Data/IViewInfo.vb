' Describes one view: name, schema, SQL text, SchemaBinding, primary key as an IIndexInfo, and
' AutoColumns with their own table name and schema.
Option Explicit On
Option Strict On

Namespace Data
    Public Interface IViewInfo

#Region "Properties"
        Property ViewName() As String

        Property ViewSchema() As String

        Property PrimaryKey() As IIndexInfo

        Property ViewSql() As String

        Property SchemaBinding() As Boolean

        Property AutoColumns() As Boolean

        Property AutoColumnsTableName() As String

        Property AutoColumnsSchema() As String
#End Region

    End Interface
End Namespace
