Namespace Developer.Data.Tables
''' <summary>
''' Key/Value/Category table named by the caller. Setting a string longer than a column's MaxLength,
''' 254 for Value, throws.
''' </summary>
Public Class UserMetaDataTable

    Inherits DataTable

    ''' <summary>
    ''' Builds a three-column string table for key, value and category text, and makes every row it
    ''' creates a UserMetaDataRow. The constructor names the table and adds the columns with length
    ''' limits of 100, 254 and 150. The DataTable machinery then calls NewRowFromBuilder whenever it
    ''' needs a row, and GetRowType tells it which row class to expect. NewRow only casts that
    ''' result, so callers get the typed row without their own CType.
    ''' </summary>
    Public Sub New(name As String)

        TableName = name

        Columns.Add(New DataColumn("Key", GetType(String)) With {.MaxLength = 100})
        Columns.Add(New DataColumn("Value", GetType(String)) With {.MaxLength = 254})
        Columns.Add(New DataColumn("Category", GetType(String)) With {.MaxLength = 150})

    End Sub

    Public Shadows Function NewRow() As UserMetaDataRow
        ' The cast cannot fail because NewRowFromBuilder always returns a UserMetaDataRow. A
        ' caller holding this table as a plain DataTable calls the base NewRow instead and gets
        ' the same row typed as DataRow.
        Return CType(MyBase.NewRow, UserMetaDataRow)
    End Function

    Protected Overrides Function GetRowType() As Type
        Return GetType(UserMetaDataRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
        Return New UserMetaDataRow(builder)
    End Function

    Public Class UserMetaDataRow

        Inherits DataRow

        Public Const ColKey As String = "Key"
        Public Const ColValue As String = "Value"
        Public Const ColCategory As String = "Category"

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' Getters go through ConvertToString with an empty default, unlike the casting getters of
        ''' the other typed rows.
        ''' </summary>
        Public Property Key As String
            Get
                Return ObjectExtensions.ConvertToString(Item(ColKey), "")
            End Get
            Set(value As String)
                Item(ColKey) = value
            End Set
        End Property

        Public Property Value As String
            Get
                Return ObjectExtensions.ConvertToString(Item(ColValue), "")
            End Get
            Set(value As String)
                Item(ColValue) = value
            End Set
        End Property

        Public Property Category As String
            Get
                Return ObjectExtensions.ConvertToString(Item(ColCategory), "")
            End Get
            Set(value As String)
                Item(ColCategory) = value
            End Set
        End Property
    End Class

End Class
End Namespace
