Option Explicit On
Option Strict On
Imports System.Collections.Generic

Namespace Data
    ''' <summary>
    ''' Interface for the infos of an index
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IIndexInfo

#Region "Properties"
        ''' <summary>
        ''' Retrieves or sets the table name
        ''' </summary>
        ''' <value></value>
        Property TableName() As String

        ''' <summary>
        ''' Retrieves or stets the table schema
        ''' </summary>
        ''' <value></value>
        Property TableSchema() As String

        ''' <summary>
        ''' Retrieves or sets the index name
        ''' </summary>
        ''' <value></value>
        Property IndexName() As String

        ''' <summary>
        ''' Retrieves or sets if the index is unique
        ''' </summary>
        ''' <value></value>
        Property Unique() As Boolean

        ''' <summary>
        ''' Retrieves or sets if the index is the primary key index. ITableInfo.PrimaryKey and
        ''' IViewInfo.PrimaryKey are typed as IIndexInfo, so a key index is read with the same
        ''' members as any other index. This contract does not tie this flag to Unique.
        ''' </summary>
        Property PrimaryKey As Boolean


        ''' <summary>
        ''' Retrieves or sets if the index is clustered
        ''' </summary>
        ''' <value></value>
        Property Clustered() As Boolean

        ''' <summary>
        ''' Retrieves or sets if the index is spatial
        ''' </summary>
        ''' <value></value>
        Property Spatial() As Boolean

        ''' <summary>
        ''' Retrieves or sets the bounds of the index
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Property Bounds() As Bounds

        ''' <summary>
        ''' Retrieves the column infos of the index
        ''' </summary>
        ''' <value></value>
        ReadOnly Property ColumnInfos() As List(Of IColumnInfo)

#End Region

    End Interface
End Namespace
