' Stores key/value metadata per table and category in a DataTable named gmMetaTable. It also holds
' constant names for some keys and a category that callers can match against the Key and Category
' columns. The constructor sets up four string columns. The overridden row factory makes every row
' a GmMetaTableRow, which backs the typed NewRow. The row properties read through
' ObjectExtensions.ConvertToString.
Imports CynoDor.Extensions

Namespace Config.Tables

    ''' <summary>
    ''' Metadaten für die Tabellen
    ''' </summary>
    Public Class GmMetaTable
        Inherits DataTable

        Public Const Name$ = "gmMetaTable"
        Public Const ColTableName$ = "TableName"
        Public Const ColKey$ = "Key"
        Public Const ColValue$ = "Value"
        ''' <summary>
        ''' ColCategory is the last column name. The Key and Cat constants that follow are values
        ''' stored in the Key and Category cells, not column names.
        ''' </summary>
        Public Const ColCategory$ = "Category"

        ''' <summary>
        ''' Key
        ''' </summary>
        Public Const KeyPrimaryKey$ = "PrimaryKey"

        ''' <summary>
        ''' Key
        ''' </summary>
        Public Const KeyMainTable$ = "MainTable"

        ''' <summary>
        ''' Category
        ''' </summary>
        Public Const CatApplication$ = "Application"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="GmMetaTable"/> class.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' This TableName is a column of the rows. It is separate from the DataTable's own
            ' TableName, which was set just above to gmMetaTable.
            Columns.Add(New DataColumn(ColTableName, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColKey, GetType(String)) With {.MaxLength = 100})
            Columns.Add(New DataColumn(ColValue, GetType(String)) With {.MaxLength = 254})
            Columns.Add(New DataColumn(ColCategory, GetType(String)) With {.MaxLength = 150})
        End Sub


        ''' <summary>
        ''' The cast is valid because NewRowFromBuilder builds each row of this table as a
        ''' GmMetaTableRow.
        ''' </summary>
        Public Overloads Function NewRow() As GmMetaTableRow
            Return CType(MyBase.NewRow(), GmMetaTableRow)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(GmMetaTableRow)
        End Function

        ''' <summary>
        ''' DataTable calls this for every row it makes, so rows added by loading are typed as well.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New GmMetaTableRow(builder)
        End Function

        ''' <summary>
        ''' Datenzeile
        ''' </summary>
        Public Class GmMetaTableRow
            Inherits DataRow

            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub


            ''' <summary>
            ''' Name der Tabelle
            ''' </summary>
            Public Property TableName() As String
                Get
                    ' Reads the TableName column of this row, not the DataTable's name, converted
                    ' through ObjectExtensions.ConvertToString.
                    Return ObjectExtensions.ConvertToString(Me(ColTableName))
                End Get
                Set(value As System.String)
                    Me(ColTableName) = value
                End Set
            End Property


            ''' <summary>
            ''' Key
            ''' </summary>
            Public Property Key() As String
                Get
                    Return ObjectExtensions.ConvertToString(Me(ColKey))
                End Get
                Set(value As System.String)
                    Me(ColKey) = value
                End Set
            End Property


            ''' <summary>
            ''' Values
            ''' </summary>
            Public Property Value() As String
                Get
                    Return ObjectExtensions.ConvertToString(Me(ColValue))
                End Get
                Set(value As System.String)
                    Me(ColValue) = value
                End Set
            End Property


            ''' <summary>
            ''' Kategorie
            ''' </summary>
            Public Property Category() As String
                Get
                    Return ObjectExtensions.ConvertToString(Me(ColCategory))
                End Get
                Set(value As System.String)
                    Me(ColCategory) = value
                End Set
            End Property

        End Class

    End Class

End Namespace
