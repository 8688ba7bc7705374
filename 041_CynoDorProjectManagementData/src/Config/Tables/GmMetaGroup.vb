' Keeps key/value entries, each tagged with a group name and a category, in a DataTable named
' gmMetaGroup, with a typed row class. The constructor defines four string columns. The row
' factory overrides make every row a GmMetaGroupRow so that NewRow can return it typed. Each
' property reads its cell through ObjectExtensions.ConvertToString and writes straight to the
' cell. No key or unique constraint is declared, so duplicate GroupName and Key pairs are
' accepted.
Imports CynoDor.Extensions

Namespace Config.Tables

    ''' <summary>
    ''' Tabelle mit Key/Values auf die Configdatei-Objekte
    ''' </summary>
    Public Class GmMetaGroup
        Inherits DataTable

        Public Const Name$ = "gmMetaGroup"
        Public Const ColGroupName$ = "GroupName"
        Public Const ColKey$ = "Key"
        Public Const ColValue$ = "Value"
        Public Const ColCategory$ = "Category"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="GmMetaGroup"/> class.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' Widths are GroupName 50, Key 100, Value 254 and Category 150 characters. A longer
            ' string assigned through a property throws ArgumentException.
            Columns.Add(New DataColumn(ColGroupName, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColKey, GetType(String)) With {.MaxLength = 100})
            Columns.Add(New DataColumn(ColValue, GetType(String)) With {.MaxLength = 254})
            Columns.Add(New DataColumn(ColCategory, GetType(String)) With {.MaxLength = 150})
        End Sub


        ''' <summary>
        ''' The cast is valid because NewRowFromBuilder builds every row of this table as a
        ''' GmMetaGroupRow. The returned row is not in Rows until it is added.
        ''' </summary>
        Public Overloads Function NewRow() As GmMetaGroupRow
            Return CType(MyBase.NewRow(), GmMetaGroupRow)
        End Function

        ''' <summary>
        ''' DataTable uses this type for the arrays it returns, for example from Select.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(GmMetaGroupRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New GmMetaGroupRow(builder)
        End Function

        ''' <summary>
        ''' Datenzeile
        ''' </summary>
        Public Class GmMetaGroupRow
            Inherits DataRow

            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub


            ''' <summary>
            ''' Name der Gruppe bzw. Spalte
            ''' </summary>
            Public Property GroupName() As String
                Get
                    ' Converts through ObjectExtensions.ConvertToString rather than implicit
                    ' conversion, as every getter in this row does.
                    Return ObjectExtensions.ConvertToString(Me(ColGroupName))
                End Get
                Set(value As System.String)
                    Me(ColGroupName) = value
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
