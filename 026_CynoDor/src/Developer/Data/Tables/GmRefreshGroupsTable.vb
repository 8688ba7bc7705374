' Defines a typed table of group entries and a nested row class that exposes the columns as
' properties. Each entry holds a group name, an application file name, a config file name and a
' boolean status. GetRowType and NewRowFromBuilder wire in the row type, so NewRow returns it
' directly. The default view is made read-only for edits, so data-bound views cannot change
' existing rows, while code can still set them through the properties.
Imports System.Data
Imports ObjectExtensions

Namespace Developer.Data.Tables
    Public Class GmRefreshGroupsTable : Inherits DataTable
        Public Const Name As String = "GmRefreshGroups"
        Public Sub New()
            TableName = Name
            ' Only DefaultView blocks edits. Other DataView instances over this table, and direct
            ' assignments to rows, are unaffected.
            DefaultView.AllowEdit = False
            With Me.Columns
                .Add(GmRefreshGroupsRow.ColGroupName, GetType(String)).MaxLength = 70
                .Add(GmRefreshGroupsRow.ColApplicationFileName, GetType(String)).MaxLength = 70
                .Add(GmRefreshGroupsRow.ColConfigFileName, GetType(String)).MaxLength = 70
                ' No default value is set, so Status holds DBNull in a new row until it is
                ' assigned.
                .Add(GmRefreshGroupsRow.ColStatus, GetType(Boolean))
            End With
        End Sub

        Public Function NewRow() As GmRefreshGroupsRow
            Return CType(MyBase.NewRow, GmRefreshGroupsRow)
        End Function
        Protected Overrides Function GetRowType() As Type
            Return GetType(GmRefreshGroupsRow)
        End Function
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New GmRefreshGroupsRow(builder)
        End Function

        ''' <summary>
        ''' Nested inside the table, so outside code refers to it as
        ''' GmRefreshGroupsTable.GmRefreshGroupsRow.
        ''' </summary>
        Public Class GmRefreshGroupsRow : Inherits DataRow
            Public Const ColGroupName As String = "GroupName"
            Public Const ColApplicationFileName As String = "ApplicationFileName"
            Public Const ColConfigFileName As String = "ConfigFileName"
            Public Const ColStatus As String = "Status"

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property GroupName() As String
                Get
                    Return CStr(Me(ColGroupName))
                End Get
                Set(ByVal value As String)
                    Me(ColGroupName) = value
                End Set
            End Property
            Public Property ApplicationFileName() As String
                Get
                    Return CStr(Me(ColApplicationFileName))
                End Get
                Set(ByVal value As String)
                    Me(ColApplicationFileName) = value
                End Set
            End Property
            Public Property ConfigFileName() As String
                Get
                    Return CStr(Me(ColConfigFileName))
                End Get
                Set(ByVal value As String)
                    Me(ColConfigFileName) = value
                End Set
            End Property
            Public Property Status() As Boolean
                Get
                    ' CBool on a Status that is still DBNull throws, so assign it before reading.
                    Return CBool(Me(ColStatus))
                End Get
                Set(ByVal value As Boolean)
                    Me(ColStatus) = value
                End Set
            End Property
        End Class
    End Class
End Namespace
