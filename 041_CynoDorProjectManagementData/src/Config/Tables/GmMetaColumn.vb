' Stores key/value metadata for individual columns of named tables in a DataTable named
' gmMetaColumn. Each row is described by a table name, a column name and a key. The table numbers
' its rows itself through an auto-increment Id. The typed row class exposes the four string cells
' and reads each one through ObjectExtensions.ConvertToString. Rows come from NewRow, whose cast
' relies on the overridden row factory.
Imports CynoDor.Extensions

Namespace Config.Tables

    ''' <summary>
    ''' Metadaten für die Spalten
    ''' </summary>
    Public Class GmMetaColumn
        Inherits DataTable

        Public Const Name$ = "gmMetaColumn"
        Public Const ColId$ = "Id"
        Public Const ColTableName$ = "TableName"
        Public Const ColColumnName$ = "ColumnName"
        Public Const ColKey$ = "Key"
        Public Const ColValue$ = "Value"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="GmMetaColumn"/> class.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' With AutoIncrement, seed 1 and the default step of 1, new rows are numbered 1, 2, 3
            ' in the order they are created. The row class has no Id property, so Id is read
            ' through the base indexer.
            Columns.Add(New DataColumn(ColId, GetType(Integer)) With {.AutoIncrement = True, .AutoIncrementSeed = 1})
            Columns.Add(New DataColumn(ColTableName, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColColumnName, GetType(String)) With {.MaxLength = 50})
            ' Key allows 100 characters and Value 254, the same widths the other meta tables use
            ' for these two columns. A longer string throws ArgumentException on assignment.
            Columns.Add(New DataColumn(ColKey, GetType(String)) With {.MaxLength = 100})
            Columns.Add(New DataColumn(ColValue, GetType(String)) With {.MaxLength = 254})
        End Sub


        ''' <summary>
        ''' The cast holds because NewRowFromBuilder below builds every row as a GmMetaColumnRow.
        ''' The new row already carries its auto-increment Id.
        ''' </summary>
        Public Overloads Function NewRow() As GmMetaColumnRow
            Return CType(MyBase.NewRow(), GmMetaColumnRow)
        End Function

        ''' <summary>
        ''' Lets DataTable create arrays of GmMetaColumnRow, for example for Select results.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(GmMetaColumnRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New GmMetaColumnRow(builder)
        End Function

        ''' <summary>
        ''' Datenzeile
        ''' </summary>
        Public Class GmMetaColumnRow
            Inherits DataRow

            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub


            ''' <summary>
            ''' Name der Tabelle
            ''' </summary>
            Public Property TableName() As String
                Get
                    ' Every getter in this row passes its cell through
                    ' ObjectExtensions.ConvertToString, so all four columns are converted the same
                    ' way.
                    Return ObjectExtensions.ConvertToString(Me(ColTableName))
                End Get
                Set(value As System.String)
                    Me(ColTableName) = value
                End Set
            End Property


            ''' <summary>
            ''' Name der Spalte
            ''' </summary>
            Public Property ColumnName() As String
                Get
                    Return ObjectExtensions.ConvertToString(Me(ColColumnName))
                End Get
                Set(value As System.String)
                    Me(ColColumnName) = value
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

        End Class

    End Class

End Namespace
