' Holds plain key/value pairs in a DataTable named gmMetaProject, the smallest of the meta tables,
' with no name or category column to scope them. A typed row class exposes Key and Value, and its
' getters convert through ObjectExtensions.ConvertToString. The overridden row factory lets NewRow
' return the typed row.
Imports CynoDor.Extensions

Namespace Config.Tables

    ''' <summary>
    ''' Tabelle, welche die Rohdaten aus der Config-Datei enthält (Key/Value oder auch Sections)
    ''' </summary>
    Public Class GmMetaProject
        Inherits DataTable

        Public Const Name$ = "gmMetaProject"
        Public Const ColKey$ = "Key"
        Public Const ColValue$ = "Value"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="GmMetaProject"/> class.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' Key takes up to 100 characters and Value up to 254. Nothing prevents two rows with
            ' the same Key.
            Columns.Add(New DataColumn(ColKey, GetType(String)) With {.MaxLength = 100})
            Columns.Add(New DataColumn(ColValue, GetType(String)) With {.MaxLength = 254})
        End Sub


        ''' <summary>
        ''' Typed NewRow. The cast relies on NewRowFromBuilder below building a GmMetaProjectRow for
        ''' each row.
        ''' </summary>
        Public Overloads Function NewRow() As GmMetaProjectRow
            Return CType(MyBase.NewRow(), GmMetaProjectRow)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(GmMetaProjectRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New GmMetaProjectRow(builder)
        End Function

        ''' <summary>
        ''' Datenzeile
        ''' </summary>
        Public Class GmMetaProjectRow
            Inherits DataRow

            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub


            ''' <summary>
            ''' Key
            ''' </summary>
            Public Property Key() As String
                Get
                    ' Both getters in this row convert through ObjectExtensions.ConvertToString,
                    ' and both setters write the given string to the cell.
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
