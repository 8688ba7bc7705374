' Defines a typed table of macro entries, each holding a macro id, an integer type and a boolean
' status, with a nested row class for typed access. The constructor adds columns named by the
' nested row's constants. The two overrides make the base table create that nested row type, which
' NewRow then casts to. The default view refuses edits.
Imports System.Data
Imports ObjectExtensions

Namespace Developer.Data.Tables
    Public Class GmRefreshMacrosTable : Inherits DataTable
        Public Const Name As String = "GmRefreshMacros"
        Public Sub New()
            TableName = Name
            DefaultView.AllowEdit = False
            With Me.Columns
                ' The names are qualified through the nested class in this file. It shares its
                ' name with the row class of the group table but is a separate type with its own
                ' columns.
                .Add(GmRefreshMacrosTable.GmRefreshGroupsRow.ColMacroId, GetType(String)).MaxLength = 40
                .Add(GmRefreshMacrosTable.GmRefreshGroupsRow.ColType, GetType(Integer))
                .Add(GmRefreshMacrosTable.GmRefreshGroupsRow.ColStatus, GetType(Boolean))
            End With
        End Sub

        ''' <summary>
        ''' Returns a detached row that joins the table only when added to Rows. Its Type and Status
        ''' stay DBNull until set, and reading them before that throws.
        ''' </summary>
        Public Function NewRow() As GmRefreshGroupsRow
            Return CType(MyBase.NewRow, GmRefreshGroupsRow)
        End Function
        Protected Overrides Function GetRowType() As Type
            Return GetType(GmRefreshGroupsRow)
        End Function
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New GmRefreshGroupsRow(builder)
        End Function

        Public Class GmRefreshGroupsRow : Inherits DataRow
            Public Const ColMacroId As String = "MacroID"
            Public Const ColType As String = "Type"
            Public Const ColStatus As String = "Status"

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property MacroId() As String
                Get
                    Return CStr(Me(ColMacroId))
                End Get
                Set(ByVal value As String)
                    Me(ColMacroId) = value
                End Set
            End Property
            Public Property Type() As Integer
                Get
                    Return CInt(Me(ColType))
                End Get
                Set(ByVal value As Integer)
                    Me(ColType) = value
                End Set
            End Property
            Public Property Status() As Boolean
                Get
                    Return CBool(Me(ColStatus))
                End Get
                Set(ByVal value As Boolean)
                    Me(ColStatus) = value
                End Set
            End Property
        End Class
    End Class
End Namespace
