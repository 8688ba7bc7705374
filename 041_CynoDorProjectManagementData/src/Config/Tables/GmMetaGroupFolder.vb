' Holds key/value entries per group folder and category in a DataTable named gmMetaGroupFolder.
' Its layout matches gmMetaGroup except that the first column is GroupFolderName. The constructor
' builds the four string columns, and the row factory overrides make each row a
' GmMetaGroupFolderRow. The typed properties read through ObjectExtensions.ConvertToString and
' write directly to the named cell. No constraint limits duplicate entries.
Imports CynoDor.Extensions

Namespace Config.Tables

    ''' <summary>
    ''' Tabelle mit Key/Values auf die Configdatei-Objekte
    ''' </summary>
    Public Class GmMetaGroupFolder
        Inherits DataTable

        Public Const Name$ = "gmMetaGroupFolder"
        Public Const ColGroupFolderName$ = "GroupFolderName"
        Public Const ColKey$ = "Key"
        Public Const ColValue$ = "Value"
        Public Const ColCategory$ = "Category"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="GmMetaGroupFolder"/> class.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' Widths match gmMetaGroup at 50, 100, 254 and 150 characters. Exceeding one on
            ' assignment throws ArgumentException.
            Columns.Add(New DataColumn(ColGroupFolderName, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColKey, GetType(String)) With {.MaxLength = 100})
            Columns.Add(New DataColumn(ColValue, GetType(String)) With {.MaxLength = 254})
            Columns.Add(New DataColumn(ColCategory, GetType(String)) With {.MaxLength = 150})
        End Sub


        ''' <summary>
        ''' Typed NewRow. The cast relies on NewRowFromBuilder below, and the row stays detached
        ''' until it is added to Rows.
        ''' </summary>
        Public Overloads Function NewRow() As GmMetaGroupFolderRow
            Return CType(MyBase.NewRow(), GmMetaGroupFolderRow)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(GmMetaGroupFolderRow)
        End Function

        ''' <summary>
        ''' Called for every row the table creates, including rows loaded into it, so every row is
        ''' the typed kind.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New GmMetaGroupFolderRow(builder)
        End Function

        ''' <summary>
        ''' Datenzeile
        ''' </summary>
        Public Class GmMetaGroupFolderRow
            Inherits DataRow

            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub


            ''' <summary>
            ''' Name der Gruppe bzw. Spalte
            ''' </summary>
            Public Property GroupFolderName() As String
                Get
                    ' Returns the cell through ObjectExtensions.ConvertToString. The setter
                    ' assigns the string as given, subject only to the 50-character limit.
                    Return ObjectExtensions.ConvertToString(Me(ColGroupFolderName))
                End Get
                Set(value As System.String)
                    Me(ColGroupFolderName) = value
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
            ''' Category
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
