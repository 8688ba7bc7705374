' Schema of one table: its columns, indexes, relationships, triggers and constraints as lists of
' this namespace's contracts, its primary key as an IIndexInfo, and lookups by column name.
Option Explicit On
Option Strict On
Imports System.Collections.Generic

Namespace Data
    <CLSCompliant(True)>
    Public Interface ITableInfo

#Region "Properties"
        Property TableName() As String

        Property TableSchema() As String

        Property PrimaryKey() As IIndexInfo

        Property AutoColumns() As Boolean

        Property AutoColumnsTableName() As String

        ''' <summary>
        ''' Settable as a whole, unlike the read-only ColumnInfos of IIndexInfo, so the list itself
        ''' can be replaced.
        ''' </summary>
        Property ColumnInfos() As List(Of IColumnInfo)

        Property IndexInfos() As List(Of IIndexInfo)

        Property RelationShipInfos() As List(Of IRelationShipInfo)

        Property TriggerInfos() As List(Of ITriggerInfo)

        Property ConstraintInfos() As List(Of IConstraintInfo)
#End Region

#Region "Operations"
        Function ContainsColumn(ByVal columnName As String) As Boolean

        Function GetColumnInfo(ByVal columnName As String) As IColumnInfo

        Function GetColumnNames() As List(Of String)
#End Region

    End Interface
End Namespace
