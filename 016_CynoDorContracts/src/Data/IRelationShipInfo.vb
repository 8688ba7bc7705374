Option Explicit On
Option Strict On
Imports System.Collections.Generic

Namespace Data
    ''' <summary>
    ''' Describes one relationship between two tables. PrimaryKeyColumns and ForeignKeyColumns are
    ''' read-only properties, so callers change the contents of those lists and never replace the
    ''' lists themselves.
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IRelationShipInfo

#Region "Properties"
        ''' <summary>
        ''' Retrieves or sets the primary key table name
        ''' </summary>
        ''' <value></value>
        Property PrimaryKeyTableName() As String

        ''' <summary>
        ''' Together with PrimaryKeyTableName, this names the primary key table.
        ''' </summary>
        Property PrimaryKeyTableSchema() As String

        ''' <summary>
        ''' Retrieves or sets the foreign key table name
        ''' </summary>
        ''' <value></value>
        Property ForeignKeyTableName() As String

        ''' <summary>
        ''' Together with ForeignKeyTableName, this names the foreign key table.
        ''' </summary>
        Property ForeignKeyTableSchema() As String

        ''' <summary>
        ''' Retrieves or sets the relationship type
        ''' </summary>
        ''' <value></value>
        Property RelationShipType() As RelationShipType

        Property RelationShipName() As String
        ''' <summary>
        ''' Retrieves the primary key column names
        ''' </summary>
        ''' <value></value>
        ReadOnly Property PrimaryKeyColumns() As List(Of String)
        ''' <summary>
        ''' Retrieve the foreign key colum names
        ''' </summary>
        ''' <value></value>
        ReadOnly Property ForeignKeyColumns() As List(Of String)
#End Region

    End Interface
End Namespace
