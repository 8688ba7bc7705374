Imports System.Data
Imports CynoDor.Data.DataTables
Imports Extensions

Namespace Developer.Data.Tables

    ''' <summary>
    ''' Typed table whose flat rows hold group settings and table settings side by side.
    ''' </summary>
    Public Class GmGroupTable : Inherits DataTable
        ''' <summary>
        ''' Used as the TableName in the constructor, so a DataSet holding this table finds it under
        ''' this text and not under the class name.
        ''' </summary>
        Public Const Name As String = "GmGroupTable"

        ''' <summary>
        ''' Builds the schema in a fixed order: columns are added in the order listed, and each name
        ''' comes from a GmGroupRow constant, so the row properties and the table columns always
        ''' refer to the same names.
        ''' </summary>
        Public Sub New()
            TableName = Name
            ' Edits made through DefaultView, such as from a bound grid, are refused. Code can
            ' still set values on the rows directly.
            DefaultView.AllowEdit = False
            With Me.Columns
                ' GroupID has the same length of 40 as the GroupID columns in GmStaticLabelTable
                ' and GruppenTable.
                .Add(GmGroupRow.ColGroupId, GetType(String)).MaxLength = 40
                .Add(GmGroupRow.ColGroupName, GetType(String)).MaxLength = 40
                ' Integer and Boolean columns get no default value, so a fresh row holds DBNull in
                ' them until code sets them, and the CInt or CBool getters throw until then.
                .Add(GmGroupRow.ColGroupItemId, GetType(Integer))
                .Add(GmGroupRow.ColTableId, GetType(String)).MaxLength = 40
                .Add(GmGroupRow.ColTableName, GetType(String)).MaxLength = 40
                .Add(GmGroupRow.ColTableSchema, GetType(String)).MaxLength = 40
                ' The column is stored under the name "TableBase", not "TableBaseName". Always
                ' look it up through the constant.
                .Add(GmGroupRow.ColTableBaseName, GetType(String)).MaxLength = 40
                ' TableOrder has no unique constraint or sort applied here; two rows may hold the
                ' same order value.
                .Add(GmGroupRow.ColTableOrder, GetType(Integer))
                .Add(GmGroupRow.ColTableHide, GetType(Boolean))
                .Add(GmGroupRow.ColTableOpen, GetType(Boolean))
                .Add(GmGroupRow.ColTableRefresh, GetType(Boolean))
                ' SetMaxLength is an extension method from the imported namespaces. The other text
                ' columns use the MaxLength property instead.
                .Add(GmGroupRow.ColTableDbPathId, GetType(String)).SetMaxLength(50, true)
                .Add(GmGroupRow.ColApplicationFileName, GetType(String)).MaxLength = 50
                ' ConfigFileName here allows 254 characters, but GmRefreshGroupsTable limits its
                ' ConfigFileName to 70.
                .Add(GmGroupRow.ColConfigFileName, GetType(String)).MaxLength = 254
                .Add(GmGroupRow.ColCopyNewObject, GetType(Boolean))

                ' UserStatus is an Integer column like the one of the same name in GruppenTable.
                .Add(GmGroupRow.ColUserStatus, GetType(Integer))
            End With
        End Sub

        ''' <summary>
        ''' Returns the typed row by casting the base NewRow result. The cast succeeds because
        ''' NewRowFromBuilder makes every row a GmGroupRow. The row is detached until it is passed
        ''' to Rows.Add.
        ''' </summary>
        Public Function NewRow() As GmGroupRow
            Return CType(MyBase.NewRow, GmGroupRow)
        End Function
        ''' <summary>
        ''' Reports GmGroupRow as the row type to DataTable, matching what NewRowFromBuilder
        ''' creates.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(GmGroupRow)
        End Function
        ''' <summary>
        ''' DataTable calls this each time it builds a row, whether through NewRow or while loading
        ''' data, so every row in this table is a GmGroupRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New GmGroupRow(builder)
        End Function

        ''' <summary>
        ''' This class is nested, so code outside the table refers to it as GmGroupTable.GmGroupRow.
        ''' </summary>
        Public Class GmGroupRow : Inherits DataRow
            ''' <summary>
            ''' These constants are the stored column names, used both by the table constructor and
            ''' by the accessors below. Changing one renames the column everywhere in this file, but
            ''' not in any code that uses the literal name.
            ''' </summary>
            Public Const ColGroupId As String = "GroupID"
            Public Const ColGroupName As String = "GroupName"
            Public Const ColGroupItemId As String = "GroupItemID"
            Public Const ColTableId As String = "TableID"
            Public Const ColTableName As String = "TableName"
            Public Const ColTableSchema As String = "TableSchema"
            Public Const ColTableBaseName As String = "TableBase"
            Public Const ColTableOrder As String = "TableOrder"
            Public Const ColTableHide As String = "TableHide"
            Public Const ColTableOpen As String = "TableOpen"
            Public Const ColTableRefresh As String = "TableRefresh"
            Public Const ColTableDbPathId As String = "TableDbPathID"
            Public Const ColApplicationFileName As String = "ApplicationFileName"
            Public Const ColConfigFileName As String = "ConfigFileName"
            Public Const ColCopyNewObject As String = "CopyNewObject"
            Public Const ColUserStatus As String = "UserStatus"

            ''' <summary>
            ''' Friend limits direct construction to this assembly, so rows are normally obtained
            ''' through the table's NewRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' The text getters use CStr, which throws while the column holds DBNull. A setter
            ''' given a string longer than the column's MaxLength throws ArgumentException; for
            ''' example, 41 characters into GroupID fails.
            ''' </summary>
            Public Property GroupId() As String
                Get
                    Return CStr(Me(ColGroupId))
                End Get
                Set(ByVal value As String)
                    Me(ColGroupId) = value
                End Set
            End Property
            Public Property GroupName() As String
                Get
                    Return CStr(Me(ColGroupName))
                End Get
                Set(ByVal value As String)
                    Me(ColGroupName) = value
                End Set
            End Property
            ''' <summary>
            ''' The column is Integer, so the stored value is boxed and CInt unboxes it; DBNull here
            ''' throws.
            ''' </summary>
            Public Property GroupItemId() As Integer
                Get
                    Return CInt(Me(ColGroupItemId))
                End Get
                Set(ByVal value As Integer)
                    Me(ColGroupItemId) = value
                End Set
            End Property
            Public Property TableId() As String
                Get
                    Return CStr(Me(ColTableId))
                End Get
                Set(ByVal value As String)
                    Me(ColTableId) = value
                End Set
            End Property
            ''' <summary>
            ''' Declared between TableId and TableName, although its column is added after
            ''' TableRefresh; property order has no effect on column order, which only the
            ''' constructor fixes.
            ''' </summary>
            Public Property TableDbPathId() As String
                Get
                    Return CStr(Me(ColTableDbPathId))
                End Get
                Set(ByVal value As String)
                    Me(ColTableDbPathId) = value
                End Set
            End Property
            Public Property TableName() As String
                Get
                    Return CStr(Me(ColTableName))
                End Get
                Set(ByVal value As String)
                    Me(ColTableName) = value
                End Set
            End Property
            Public Property TableSchema As String
                Get
                    Return CStr(Me(ColTableSchema))
                End Get
                Set(value As String)
                    Me(ColTableSchema) = value
                End Set
            End Property
            Public Property TableBaseName() As String
                Get
                    Return CStr(Me(ColTableBaseName))
                End Get
                Set(ByVal value As String)
                    Me(ColTableBaseName) = value
                End Set
            End Property
            ''' <summary>
            ''' Throws while the column holds DBNull, like the other CInt getters.
            ''' </summary>
            Public Property TableOrder() As Integer
                Get
                    Return CInt(Me(ColTableOrder))
                End Get
                Set(ByVal value As Integer)
                    Me(ColTableOrder) = value
                End Set
            End Property
            ''' <summary>
            ''' New rows hold DBNull in TableHide, TableOpen and TableRefresh until those columns
            ''' are set, so CBool throws on them before then.
            ''' </summary>
            Public Property TableHide() As Boolean
                Get
                    Return CBool(Me(ColTableHide))
                End Get
                Set(ByVal value As Boolean)
                    Me(ColTableHide) = value
                End Set
            End Property
            Public Property TableOpen() As Boolean
                Get
                    Return CBool(Me(ColTableOpen))
                End Get
                Set(ByVal value As Boolean)
                    Me(ColTableOpen) = value
                End Set
            End Property
            Public Property TableRefresh() As Boolean
                Get
                    Return CBool(Me(ColTableRefresh))
                End Get
                Set(ByVal value As Boolean)
                    Me(ColTableRefresh) = value
                End Set
            End Property
            ''' <summary>
            ''' Uses CStr, so unlike ConfigFileName below it throws when the column holds DBNull.
            ''' </summary>
            Public Property ApplicationFileName() As String
                Get
                    Return CStr(Me(ColApplicationFileName))
                End Get
                Set(ByVal value As String)
                    Me(ColApplicationFileName) = value
                End Set
            End Property
            ''' <summary>
            ''' Unlike the other getters, this one does not use CStr, which throws on DBNull. An
            ''' empty string is passed as the second argument.
            ''' </summary>
            Public Property ConfigFileName() As String
                Get
                    Return ObjectExtensions.ConvertToString(Me(ColConfigFileName), "")
                End Get
                Set(ByVal value As String)
                    Me(ColConfigFileName) = value
                End Set
            End Property
            ''' <summary>
            ''' CopyNewObject is also a Boolean column without a default, so this getter throws on a
            ''' new row until the value is set.
            ''' </summary>
            Public Property CopyNewObject() As Boolean
                Get
                    Return CBool(Me(ColCopyNewObject))
                End Get
                Set(ByVal value As Boolean)
                    Me(ColCopyNewObject) = value
                End Set
            End Property
            ''' <summary>
            ''' Throws while UserStatus holds DBNull, since no default is given for the column.
            ''' </summary>
            Public Property UserStatus() As Integer
                Get
                    Return CInt(Me(ColUserStatus))
                End Get
                Set(ByVal value As Integer)
                    Me(ColUserStatus) = value
                End Set
            End Property
        End Class
    End Class

End Namespace
