Imports System.Data
Imports ObjectExtensions

Namespace Developer.Data.Tables

    ''' <summary>
    ''' Typed table of storage paths, numbered by Pfad_id starting at 1. GruppenTable and
    ''' RelationenTable use the same column name and Integer type.
    ''' </summary>
    Public Class PfadeTable : Inherits DataTable
        ''' <summary>
        ''' The table is registered under "Pfade"; DataSet lookups by name must use this constant.
        ''' </summary>
        Public Const Name As String = "Pfade"

        ''' <summary>
        ''' DefaultView.AllowEdit stays at its default of True here, unlike GmGroupTable.
        ''' </summary>
        Public Sub New()
            TableName = Name

            Dim column As DataColumn
            ' The step stays at its default of 1, so the first three rows from NewRow get 1, 2 and
            ' 3.
            column = Columns.Add(PfadeRow.ColPfadId, GetType(Integer))
            column.AutoIncrement = True
            column.AutoIncrementSeed = 1
            ' Bezeichnung allows 50 characters; a longer value makes the assignment throw
            ' ArgumentException.
            Columns.Add(PfadeRow.ColBezeichnung, GetType(String)).MaxLength = 50
            ' The path columns allow 250 characters, not the 254 used for other long text in these
            ' tables.
            Columns.Add(PfadeRow.ColPfad, GetType(String)).MaxLength = 250
            Columns.Add(PfadeRow.ColNetzwerkpfad, GetType(String)).MaxLength = 250
            Columns.Add(PfadeRow.ColInternetCityPfad, GetType(String)).MaxLength = 250
        End Sub

        ''' <summary>
        ''' The cast succeeds because NewRowFromBuilder creates only PfadeRow instances; the row
        ''' stays detached until added to Rows.
        ''' </summary>
        Public Function NewRow() As PfadeRow
            Return CType(MyBase.NewRow, PfadeRow)
        End Function
        Protected Overrides Function GetRowType() As Type
            Return GetType(PfadeRow)
        End Function
        ''' <summary>
        ''' DataTable calls this for every row it builds, so all rows in the table are PfadeRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New PfadeRow(builder)
        End Function
    End Class
    ''' <summary>
    ''' Declared at namespace level, like GruppenRow, not nested inside its table.
    ''' </summary>
    Public Class PfadeRow : Inherits DataRow
        Public Const ColPfadId As String = "Pfad_id"
        Public Const ColBezeichnung As String = "Bezeichnung"
        Public Const ColPfad As String = "Pfad"
        Public Const ColNetzwerkpfad As String = "Netzwerkpfad"
        Public Const ColInternetCityPfad As String = "InternetCityPfad"

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' The setter can overwrite the auto-incremented id; no unique constraint prevents two rows
        ''' from sharing a Pfad_id.
        ''' </summary>
        Public Property PfadId() As Integer
            Get
                Return CInt(Me(ColPfadId))
            End Get
            Set(ByVal value As Integer)
                Me(ColPfadId) = value
            End Set
        End Property
        Public Property Bezeichnung() As String
            Get
                Return CStr(Me(ColBezeichnung))
            End Get
            Set(ByVal value As String)
                Me(ColBezeichnung) = value
            End Set
        End Property
        Public Property Pfad() As String
            Get
                Return CStr(Me(ColPfad))
            End Get
            Set(ByVal value As String)
                Me(ColPfad) = value
            End Set
        End Property
        Public Property Netzwerkpfad() As String
            Get
                Return CStr(Me(ColNetzwerkpfad))
            End Get
            Set(ByVal value As String)
                Me(ColNetzwerkpfad) = value
            End Set
        End Property
        ''' <summary>
        ''' Only this path getter avoids CStr. Pfad, Netzwerkpfad and Bezeichnung throw while their
        ''' column holds DBNull.
        ''' </summary>
        Public Property InternetCityPfad() As String
            Get
                Return ObjectExtensions.ConvertToString(Me(ColInternetCityPfad), "")
            End Get
            Set(ByVal value As String)
                Me(ColInternetCityPfad) = value
            End Set
        End Property
    End Class

End Namespace
