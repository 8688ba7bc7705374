' Stores static label entries in a DataTable named gmStaticLabel. Each entry is tied to a GroupId
' and ApplicationName and holds a map layer, a sort value, a text, a maximum count, a select
' string and a show flag. The constructor defines the columns, and the overridden row factory
' makes every row a GmStaticLabelRow so that NewRow can return it typed. Each typed property maps
' one-to-one onto a cell. Getters return the raw cell through Visual Basic's implicit conversion,
' without ObjectExtensions.ConvertToString, so a DBNull cell is handed to that conversion as is.
Imports CynoDor.Extensions

Namespace Config.Tables

    ''' <summary>
    ''' Tabelle, welche die statischen Beschriftungen enthält
    ''' </summary>
    Public Class GmStaticLabel
        Inherits DataTable

        Public Const Name$ = "gmStaticLabel"
        Public Const ColGroupId$ = "GroupId"
        Public Const ColApplicationName$ = "ApplicationName"
        Public Const ColMapLayer$ = "MapLayer"
        Public Const ColSort$ = "Sort"
        Public Const ColDataText$ = "DataText"
        Public Const ColDataMax$ = "DataMax"
        Public Const ColDataSelect$ = "DataSelect"
        Public Const ColDataShow$ = "DataShow"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="GmStaticLabel"/> class.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' GroupId and ApplicationName have the same widths, 40 and 50, as the matching columns
            ' in gmGroupTable.
            Columns.Add(New DataColumn(ColGroupId, GetType(String)) With {.MaxLength = 40})
            Columns.Add(New DataColumn(ColApplicationName, GetType(String)) With {.MaxLength = 50})
            ' MapLayer and DataText are limited to 32 characters, while DataSelect allows 254.
            ' Longer strings throw ArgumentException on assignment.
            Columns.Add(New DataColumn(ColMapLayer, GetType(String)) With {.MaxLength = 32})
            ' Sort, DataMax and DataShow have no default value and hold DBNull in a fresh row.
            Columns.Add(New DataColumn(ColSort, GetType(Integer)))
            Columns.Add(New DataColumn(ColDataText, GetType(String)) With {.MaxLength = 32})
            Columns.Add(New DataColumn(ColDataMax, GetType(Integer)))
            Columns.Add(New DataColumn(ColDataSelect, GetType(String)) With {.MaxLength = 254})
            Columns.Add(New DataColumn(ColDataShow, GetType(Boolean)))
        End Sub


        ''' <summary>
        ''' The cast is valid because NewRowFromBuilder below builds every row as a
        ''' GmStaticLabelRow.
        ''' </summary>
        Public Overloads Function NewRow() As GmStaticLabelRow
            Return CType(MyBase.NewRow(), GmStaticLabelRow)
        End Function

        ''' <summary>
        ''' Lets DataTable create arrays of GmStaticLabelRow, for example for Select results.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(GmStaticLabelRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New GmStaticLabelRow(builder)
        End Function

        ''' <summary>
        ''' Datenzeile
        ''' </summary>
        Public Class GmStaticLabelRow
            Inherits DataRow

            ''' <summary>
            ''' Friend, so rows are created only through the table's factory, which passes the
            ''' builder that binds them to this table.
            ''' </summary>
            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub


            ''' <summary>
            ''' Schlüssel aus gmGroupTable
            ''' </summary>
            Public Property GroupId() As String
                Get
                    Return Me(ColGroupId)
                End Get
                Set(value As System.String)
                    Me(ColGroupId) = value
                End Set
            End Property


            ''' <summary>
            ''' Schlüssel aus gmGroupTable
            ''' </summary>
            Public Property ApplicationName() As String
                Get
                    Return Me(ColApplicationName)
                End Get
                Set(value As System.String)
                    Me(ColApplicationName) = value
                End Set
            End Property


            ''' <summary>
            ''' MapLayer
            ''' </summary>
            Public Property MapLayer() As String
                Get
                    Return Me(ColMapLayer)
                End Get
                Set(value As System.String)
                    Me(ColMapLayer) = value
                End Set
            End Property


            ''' <summary>
            ''' Label-Id
            ''' </summary>
            Public Property Sort() As Integer
                Get
                    ' Read with implicit Object-to-Integer conversion. The column is Integer, so a
                    ' value stored by the setter converts directly.
                    Return Me(ColSort)
                End Get
                Set(value As System.Int32)
                    Me(ColSort) = value
                End Set
            End Property


            ''' <summary>
            ''' Text
            ''' </summary>
            Public Property DataText() As String
                Get
                    Return Me(ColDataText)
                End Get
                Set(value As System.String)
                    Me(ColDataText) = value
                End Set
            End Property


            ''' <summary>
            ''' Maximale Anzahl der Objekte
            ''' </summary>
            Public Property DataMax() As Integer
                Get
                    ' DataMax is stored as an Integer. Nothing here bounds it, so 0 or negative
                    ' values are accepted.
                    Return Me(ColDataMax)
                End Get
                Set(value As System.Int32)
                    Me(ColDataMax) = value
                End Set
            End Property


            ''' <summary>
            ''' Text
            ''' </summary>
            Public Property DataSelect() As String
                Get
                    ' DataSelect is a separate column from DataText and allows 254 characters
                    ' instead of 32.
                    Return Me(ColDataSelect)
                End Get
                Set(value As System.String)
                    Me(ColDataSelect) = value
                End Set
            End Property


            ''' <summary>
            ''' Show
            ''' </summary>
            Public Property DataShow() As Boolean
                Get
                    ' The Boolean cell is converted implicitly, like the other getters in this
                    ' row.
                    Return Me(ColDataShow)
                End Get
                Set(value As System.Boolean)
                    Me(ColDataShow) = value
                End Set
            End Property

        End Class

    End Class

End Namespace
