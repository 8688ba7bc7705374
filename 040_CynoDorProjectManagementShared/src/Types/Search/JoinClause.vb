' Describes one join between two search tables: the link type, a column name on each side and the
' comparison operator between them. All fields are ReadOnly and assigned once in the constructor,
' so a clause cannot change after creation.
Imports CynoDor.Data

Namespace Types.Search
Public Class JoinClause

    Public ReadOnly JoinType As LinkType
    Public ReadOnly SourceTable As TableBase
    Public ReadOnly SourceColumn As String
    Public ReadOnly ComparisonOperator As ComparisonType
    Public ReadOnly TargetTable As TableBase
    Public ReadOnly TargetColumn As String

    ''' <summary>
    ''' Definiert eine Verknüpfung für eine Tabellenabfrage
    ''' </summary>
    Public Sub New(join As LinkType, sourceTable As TableBase, sourceColName As String, [operator] As ComparisonType, targetTable As TableBase, targetColName As String)
        JoinType = join
        ' Me is required because VB names are case-insensitive: the parameter sourceTable hides
        ' the field, and without Me the parameter would be assigned to itself.
        Me.SourceTable = sourceTable
        SourceColumn = sourceColName
        ComparisonOperator = [operator]
        Me.TargetTable = targetTable
        TargetColumn = targetColName
    End Sub

End Class
End Namespace
