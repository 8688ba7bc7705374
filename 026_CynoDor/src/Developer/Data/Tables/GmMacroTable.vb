' Defines a typed ADO.NET table for macro records, plus a row class that reads and writes its ten
' columns by name. The constructor builds the schema from the row's column-name constants, so the
' two types must agree on every name. GetRowType and NewRowFromBuilder make the base DataTable
' create GmMacroRow instances, which is what lets NewRow cast the base result without failing. A
' row from NewRow is detached, so the caller still has to add it to Rows.
Imports System.Data
Namespace Developer.Data.Tables
    Public Class GmMacroTable : Inherits DataTable
        Public Const Name As String = "gmMacro"
        Public Sub New()
            TableName = Name

            ' String lengths are enforced by the column. Assigning a longer value, such as a
            ' 41-character macro id, makes the row raise an exception instead of truncating the
            ' text.
            Columns.Add(GmMacroRow.ColMacroId, GetType(String)).MaxLength = 40
            Columns.Add(GmMacroRow.ColGroup, GetType(String)).MaxLength = 40

            Dim column As DataColumn
            ' ItemID is generated by the table, not by the caller. With the default step of 1, the
            ' first generated value is 30210, the next 30211, and so on.
            column = Columns.Add(GmMacroRow.ColItemId, GetType(Integer))
            column.AutoIncrement = True
            column.AutoIncrementSeed = 30210

            Columns.Add(GmMacroRow.ColName, GetType(String)).MaxLength = 254
            Columns.Add(GmMacroRow.ColSort, GetType(Integer))
            Columns.Add(GmMacroRow.ColMenu, GetType(String)).MaxLength = 50
            Columns.Add(GmMacroRow.ColButtonPad, GetType(String)).MaxLength = 50
            Columns.Add(GmMacroRow.ColIconId, GetType(Integer))
            Columns.Add(GmMacroRow.ColIconDll, GetType(String)).MaxLength = 50
            Columns.Add(GmMacroRow.ColType, GetType(Integer))
        End Sub

        ''' <summary>
        ''' Hides the base NewRow so callers get a typed row. The cast succeeds only because the two
        ''' overrides below make the base method build a GmMacroRow.
        ''' </summary>
        Public Function NewRow() As GmMacroRow
            Return CType(MyBase.NewRow, GmMacroRow)
        End Function
        ''' <summary>
        ''' Together with NewRowFromBuilder, this tells the DataTable which row class to create.
        ''' Both must name the same type, or the cast in NewRow throws.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(GmMacroRow)
        End Function
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New GmMacroRow(builder)
        End Function
    End Class
    Public Class GmMacroRow : Inherits DataRow
        Public Const ColMacroId As String = "MacroID"
        Public Const ColGroup As String = "Group"
        Public Const ColItemId As String = "ItemID"
        Public Const ColName As String = "Name"
        Public Const ColSort As String = "Sort"
        Public Const ColMenu As String = "Menu"
        Public Const ColButtonPad As String = "ButtonPad"
        Public Const ColIconId As String = "IconID"
        Public Const ColIconDll As String = "IconDLL"
        Public Const ColType As String = "Type"

        ''' <summary>
        ''' Friend, so rows are created through the table's builder rather than constructed directly
        ''' from outside the assembly.
        ''' </summary>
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
        Public Property Group() As String
            Get
                Return CStr(Me(ColGroup))
            End Get
            Set(ByVal value As String)
                Me(ColGroup) = value
            End Set
        End Property
        ''' <summary>
        ''' Integer getters unbox with CInt, so reading a column that still holds DBNull throws.
        ''' Check IsNull first for rows that are not fully filled.
        ''' </summary>
        Public Property ItemId() As Integer
            Get
                Return CInt(Me(ColItemId))
            End Get
            Set(ByVal value As Integer)
                Me(ColItemId) = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return CStr(Me(ColName))
            End Get
            Set(ByVal value As String)
                Me(ColName) = value
            End Set
        End Property
        Public Property Sort() As Integer
            Get
                Return CInt(Me(ColSort))
            End Get
            Set(ByVal value As Integer)
                Me(ColSort) = value
            End Set
        End Property
        Public Property Menu() As String
            Get
                Return CStr(Me(ColMenu))
            End Get
            Set(ByVal value As String)
                Me(ColMenu) = value
            End Set
        End Property
        Public Property ButtonPad() As String
            Get
                Return CStr(Me(ColButtonPad))
            End Get
            Set(ByVal value As String)
                Me(ColButtonPad) = value
            End Set
        End Property
        Public Property IconId() As Integer
            Get
                Return CInt(Me(ColIconId))
            End Get
            Set(ByVal value As Integer)
                Me(ColIconId) = value
            End Set
        End Property
        Public Property IconDll() As String
            Get
                Return CStr(Me(ColIconDll))
            End Get
            Set(ByVal value As String)
                Me(ColIconDll) = value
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
    End Class
End Namespace
