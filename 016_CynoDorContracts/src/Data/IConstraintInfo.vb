Option Explicit On
Option Strict On
Imports System.Collections.Generic


Namespace Data
    ''' <summary>
    ''' Interface for the infos of a Constraint
    ''' </summary>
    <CLSCompliant(True)>
    Public Interface IConstraintInfo

        ''' <summary>
        ''' Types of IConstraintInfo
        ''' </summary>
        Enum ConstraintType As Byte
            ''' <summary>
            ''' Primary key constraints
            ''' </summary>
            PrimaryKey = 1
            ''' <summary>
            ''' Check constraints
            ''' </summary>
            [Check] = 2
        End Enum

#Region "Properties"
        ''' <summary>
        ''' Retrieves or sets the involved column names
        ''' </summary>
        ''' <value>The involved column names</value>
        Property ColumnNames() As List(Of String)

        ''' <summary>
        ''' Retrieves or sets the constraint type
        ''' </summary>
        ''' <value>The UniqueConstraint type</value>
        Property [Type]() As ConstraintType
        ''' <summary>
        ''' Retrieves the constraint name
        ''' </summary>
        ''' <value></value>
        ReadOnly Property Name() As String

        ''' <summary>
        ''' Retrieves or sets the Constraint
        ''' </summary>
        ''' <value></value>
        Property Constraint() As String
#End Region
    End Interface
End Namespace
