' Keeps user-related key/value entries by category in a DataTable named gmMetaUser. It has no
' table or group column, so only the Key and Category pair tells entries apart. Constants name
' some expected keys, two categories and an AddressColumn value. The rest mirrors the other meta
' tables: three string columns, a row factory override that makes every row a GmMetaUserRow, and
' getters that convert through ObjectExtensions.ConvertToString.
Imports CynoDor.Extensions

Namespace Config.Tables

    ''' <summary>
    ''' Metadaten für die User
    ''' </summary>
    Public Class GmMetaUser
        Inherits DataTable

        Public Const Name$ = "gmMetaUser"
        Public Const ColKey$ = "Key"
        Public Const ColValue$ = "Value"
        ''' <summary>
        ''' The Key, Cat and Prop constants after ColCategory are values meant for cells. Only the
        ''' three Col constants are column names.
        ''' </summary>
        Public Const ColCategory$ = "Category"

        ''' <summary>
        ''' Key
        ''' </summary>
        Public Const KeyUserName$ = "UserName"

        ''' <summary>
        ''' Key
        ''' </summary>
        Public Const KeyIsAdmin$ = "IsAdmin"

        ''' <summary>
        ''' Key
        ''' </summary>
        Public Const KeyUserStatus$ = "UserStatus"

        ''' <summary>
        ''' Category
        ''' </summary>
        Public Const CatUser$ = "User"

        ''' <summary>
        ''' Category
        ''' </summary>
        Public Const CatAddress$ = "Address"

        ''' <summary>
        ''' Property
        ''' </summary>
        Public Const PropAddressColumn$ = "AddressColumn"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="GmMetaUser"/> class.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' Key allows 100 characters, Value 254 and Category 150. A longer string throws
            ' ArgumentException when assigned.
            Columns.Add(New DataColumn(ColKey, GetType(String)) With {.MaxLength = 100})
            Columns.Add(New DataColumn(ColValue, GetType(String)) With {.MaxLength = 254})
            Columns.Add(New DataColumn(ColCategory, GetType(String)) With {.MaxLength = 150})
        End Sub


        ''' <summary>
        ''' Typed NewRow. The cast is valid because NewRowFromBuilder builds every row as a
        ''' GmMetaUserRow.
        ''' </summary>
        Public Overloads Function NewRow() As GmMetaUserRow
            Return CType(MyBase.NewRow(), GmMetaUserRow)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(GmMetaUserRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New GmMetaUserRow(builder)
        End Function

        ''' <summary>
        ''' Datenzeile
        ''' </summary>
        Public Class GmMetaUserRow
            Inherits DataRow

            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub


            ''' <summary>
            ''' Key
            ''' </summary>
            Public Property Key() As String
                Get
                    ' Each getter here converts its cell through ObjectExtensions.ConvertToString,
                    ' and each setter writes the string unchanged.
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
