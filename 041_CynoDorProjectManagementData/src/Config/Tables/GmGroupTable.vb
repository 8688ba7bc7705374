' Defines an in-memory DataTable named gmGroupTable, and a typed row class for it, in which each
' row joins a group (GroupId, GroupName) to a table (TableId, TableName, schema, base name) and
' carries that table's order, flags, application and config file settings. The constructor fixes
' the schema from the Col constants. The overridden row factory makes every row the table creates
' a GmGroupTableRow, which is what lets NewRow return the typed row. Each row property reads or
' writes one cell by column name, so a Col constant is the single link between a column and its
' accessor, and renaming one changes both.
Imports CynoDor.Extensions

Namespace Config.Tables

    ''' <summary>
    ''' Tabelle, welche die Konfiguration pro Gruppe bzw. Tabelle beschreibt
    ''' </summary>
    Public Class GmGroupTable
        Inherits System.Data.DataTable

        ''' <summary>
        ''' Name is assigned to the DataTable's TableName in the constructor. Each Col constant is
        ''' both the DataColumn name and the key the typed row uses to index its cells.
        ''' </summary>
        Public Const Name$ = "gmGroupTable"
        Public Const ColGroupId$ = "GroupId"
        Public Const ColGroupName$ = "GroupName"
        Public Const ColTableId$ = "TableId"
        Public Const ColTableName$ = "TableName"
        Public Const ColTableSchema$ = "TableSchema"
        Public Const ColTableBaseName$ = "TableBase"
        Public Const ColTableOrder$ = "TableOrder"
        Public Const ColTableHide$ = "TableHide"
        Public Const ColTableOpen$ = "TableOpen"
        Public Const ColTableRefresh$ = "TableRefresh"
        Public Const ColTableDbPathId$ = "TableDbPathId"
        Public Const ColApplicationName$ = "ApplicationName"
        Public Const ColConfigFileName$ = "ConfigFileName"
        Public Const ColCopyNewObject$ = "CopyNewObject"
        Public Const ColUserStatus$ = "UserStatus"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="GmGroupTable"/> class.
        ''' </summary>
        Public Sub New()
            ' The table identifies itself by this fixed name, for example inside a DataSet or when
            ' written with WriteXml.
            TableName = Name

            ' Only edits made through DefaultView, such as by controls bound to it, are blocked.
            ' Rows changed through the typed properties or the DataRow indexer are not affected.
            DefaultView.AllowEdit = False
            ' String columns get a MaxLength, so assigning a longer string throws
            ' ArgumentException. With MaxLength 40, a 41-character GroupId is rejected at the
            ' setter.
            Columns.Add(New System.Data.DataColumn(ColGroupId, GetType(String)) With {.MaxLength = 40})
            Columns.Add(New System.Data.DataColumn(ColGroupName, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New System.Data.DataColumn(ColTableId, GetType(String)) With {.MaxLength = 40})
            Columns.Add(New System.Data.DataColumn(ColTableName, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New System.Data.DataColumn(ColTableSchema, GetType(String)) With {.MaxLength = 40})
            Columns.Add(New System.Data.DataColumn(ColTableBaseName, GetType(String)) With {.MaxLength = 50})
            ' Integer and Boolean columns have no default value, so a new row holds DBNull in them
            ' until a property sets them.
            Columns.Add(New System.Data.DataColumn(ColTableOrder, GetType(Integer)))
            Columns.Add(New System.Data.DataColumn(ColTableHide, GetType(Boolean)))
            Columns.Add(New System.Data.DataColumn(ColTableOpen, GetType(Boolean)))
            Columns.Add(New System.Data.DataColumn(ColTableRefresh, GetType(Boolean)))
            ' AllowDBNull is already True by default for every DataColumn, so this states for
            ' TableDbPathId what holds for all columns here.
            Columns.Add(New System.Data.DataColumn(ColTableDbPathId, GetType(String)) With {
                        .MaxLength = 50,
                        .AllowDBNull = True})
            Columns.Add(New System.Data.DataColumn(ColApplicationName, GetType(String)) With {.MaxLength = 50})
            ' ConfigFileName allows up to 254 characters, against 40 or 50 for the other string
            ' columns.
            Columns.Add(New System.Data.DataColumn(ColConfigFileName, GetType(String)) With {.MaxLength = 254})
            Columns.Add(New System.Data.DataColumn(ColCopyNewObject, GetType(Boolean)))
            Columns.Add(New System.Data.DataColumn(ColUserStatus, GetType(Integer)))
        End Sub


        ''' <summary>
        ''' Overloads hides the untyped DataTable.NewRow. The cast cannot fail because
        ''' NewRowFromBuilder below builds every row of this table as a GmGroupTableRow. The
        ''' returned row is detached until it is added to Rows.
        ''' </summary>
        Public Overloads Function NewRow() As GmGroupTableRow
            Return CType(MyBase.NewRow(), GmGroupTableRow)
        End Function

        ''' <summary>
        ''' DataTable uses this type when it creates row arrays, so results such as Select can be
        ''' cast to GmGroupTableRow.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(GmGroupTableRow)
        End Function

        ''' <summary>
        ''' DataTable calls this factory for each new row, including rows created while loading
        ''' data. It is what makes the typed casts in NewRow and in callers valid.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New GmGroupTableRow(builder)
        End Function

        ''' <summary>
        ''' Datenzeile
        ''' </summary>
        Public Class GmGroupTableRow
            Inherits DataRow

            ''' <summary>
            ''' Friend, so outside code can get rows only through the table's factory, which
            ''' supplies the builder that binds the row to this table.
            ''' </summary>
            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub


            ''' <summary>
            ''' Schlüssel aus gmGroup
            ''' </summary>
            Public Property GroupId() As String
                Get
                    ' The cell is an Object, so the String result comes from Visual Basic's
                    ' implicit conversion. Unlike ConfigFileName, it does not pass through
                    ' ObjectExtensions.ConvertToString, so a DBNull cell reaches that conversion
                    ' unchanged.
                    Return Me(ColGroupId)
                End Get
                Set(value As System.String)
                    ' Assigning through the DataRow indexer checks the column type and MaxLength,
                    ' and the row records the change in its RowState.
                    Me(ColGroupId) = value
                End Set
            End Property


            ''' <summary>
            ''' Name der Gruppe
            ''' </summary>
            Public Property GroupName() As String
                Get
                    Return Me(ColGroupName)
                End Get
                Set(value As System.String)
                    Me(ColGroupName) = value
                End Set
            End Property


            ''' <summary>
            ''' Schlüssel aus gmTable
            ''' </summary>
            Public Property TableId() As String
                Get
                    Return Me(ColTableId)
                End Get
                Set(value As System.String)
                    Me(ColTableId) = value
                End Set
            End Property


            ''' <summary>
            ''' Schlüssel aus gmTable
            ''' </summary>
            Public Property TableDbPathId() As String
                Get
                    ' This is the one column the constructor declares nullable explicitly. Its
                    ' getter still converts the raw cell implicitly, like the other string
                    ' getters.
                    Return Me(ColTableDbPathId)
                End Get
                Set(value As System.String)
                    Me(ColTableDbPathId) = value
                End Set
            End Property


            ''' <summary>
            ''' Tabellen-/View-Name
            ''' </summary>
            Public Property TableName() As String
                Get
                    Return Me(ColTableName)
                End Get
                Set(value As System.String)
                    Me(ColTableName) = value
                End Set
            End Property


            ''' <summary>
            ''' Schema
            ''' </summary>
            Public Property TableSchema() As String
                Get
                    Return Me(ColTableSchema)
                End Get
                Set(value As System.String)
                    Me(ColTableSchema) = value
                End Set
            End Property


            ''' <summary>
            ''' Basis-Tabellenname
            ''' </summary>
            Public Property TableBaseName() As String
                Get
                    Return Me(ColTableBaseName)
                End Get
                Set(value As System.String)
                    Me(ColTableBaseName) = value
                End Set
            End Property


            ''' <summary>
            ''' Sortierung der Gruppen/Tabellen
            ''' </summary>
            Public Property TableOrder() As Integer
                Get
                    ' Implicit conversion from the cell's Object to Integer. The column is typed
                    ' Integer, so a value stored through the setter converts directly.
                    Return Me(ColTableOrder)
                End Get
                Set(value As System.Int32)
                    Me(ColTableOrder) = value
                End Set
            End Property


            ''' <summary>
            ''' Dialog-Fenster anzeigen (true), NICHT anzeigen (false)
            ''' </summary>
            Public Property TableHide() As Boolean
                Get
                    Return Me(ColTableHide)
                End Get
                Set(value As System.Boolean)
                    Me(ColTableHide) = value
                End Set
            End Property


            ''' <summary>
            ''' Dialog-Fenster beim Start automatisch öffnen (true), NICHT öffnen (false)
            ''' </summary>
            Public Property TableOpen() As Boolean
                Get
                    Return Me(ColTableOpen)
                End Get
                Set(value As System.Boolean)
                    Me(ColTableOpen) = value
                End Set
            End Property


            ''' <summary>
            ''' Tabelle/Ansicht in automatische Aktualisierung einbeziehen (true)
            ''' </summary>
            Public Property TableRefresh() As Boolean
                Get
                    Return Me(ColTableRefresh)
                End Get
                Set(value As System.Boolean)
                    Me(ColTableRefresh) = value
                End Set
            End Property


            ''' <summary>
            ''' Name der CynoDor-Anwendung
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
            ''' Name der Karteienkarte-Konfigurationsdatei
            ''' </summary>
            Public Property ConfigFileName() As String
                Get
                    ' This is the only string getter in this row that goes through
                    ' ObjectExtensions.ConvertToString instead of returning the raw cell.
                    Return ObjectExtensions.ConvertToString(Me(ColConfigFileName))
                End Get
                Set(value As System.String)
                    Me(ColConfigFileName) = value
                End Set
            End Property


            ''' <summary>
            ''' Kopieren der Objektdaten zulassen
            ''' </summary>
            Public Property CopyNewObject() As Boolean
                Get
                    Return Me(ColCopyNewObject)
                End Get
                Set(value As System.Boolean)
                    Me(ColCopyNewObject) = value
                End Set
            End Property


            ''' <summary>
            ''' Für IGE-Version : Kennzeichen, ob Tabelle aktiviert(1), Default(0) oder
            ''' inaktiv(-1) gesetzt ist
            ''' </summary>
            Public Property UserStatus() As Integer
                Get
                    ' Uses an explicit CInt where the other getters rely on implicit conversion.
                    ' The documented values are 1, 0 and -1, but the Integer column accepts any
                    ' value.
                    Return CInt(Me(ColUserStatus))
                End Get
                Set(value As System.Int32)
                    Me(ColUserStatus) = value
                End Set
            End Property

        End Class

    End Class

End Namespace
