Imports System.Data
Imports ObjectExtensions

Namespace Developer.Data.Tables

    ''' <summary>
    ''' Typed table of groups, numbered by Gruppen_id. It links to storage paths through Pfad_id and
    ''' MasterPfad_ID.
    ''' </summary>
    Public Class GruppenTable : Inherits DataTable
        ''' <summary>
        ''' The table is registered as "Gruppen", which differs from the class name; lookups by name
        ''' in a DataSet must use this constant.
        ''' </summary>
        Public Const Name As String = "Gruppen"

        ''' <summary>
        ''' Unlike GmGroupTable, this constructor leaves DefaultView.AllowEdit at its default of
        ''' True, so edits through a bound view are accepted.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' The variable is only needed to set the auto-increment properties on the first
            ' column.
            Dim column As DataColumn
            ' Gruppen_id starts at 1 and rises by 1 with each NewRow. It counts independently of
            ' the 30210 seed used by ItemID in GmMacroTable.
            column = Columns.Add(GruppenRow.ColGruppenId, GetType(Integer))
            ' AutoIncrement does not make the column read-only or unique, and no primary key is
            ' set, so code can still assign any Gruppen_id, including one already used by another
            ' row.
            column.AutoIncrement = True
            column.AutoIncrementSeed = 1
            Columns.Add(GruppenRow.ColGruppenname, GetType(String)).MaxLength = 50
            ' This column has the same name and Integer type as PfadeRow.ColPfadId.
            Columns.Add(GruppenRow.ColPfadId, GetType(Integer))
            ' SetCaption is an extension method from ObjectExtensions. It replaces the MaxLength
            ' assignment used on the other text columns.
            Columns.Add(GruppenRow.ColProgramm, GetType(String)).SetCaption("Anwendung", 50)
            Columns.Add(GruppenRow.ColCfgDatei, GetType(String)).SetCaption("Konfiguration", 254)
            ' UserStatus has the same name and Integer type as in GmGroupTable.
            Columns.Add(GruppenRow.ColUserStatus, GetType(Integer))
            Columns.Add(GruppenRow.ColGruppenStatus, GetType(String)).MaxLength = 50
            ' alte_Gruppen_id is a plain Integer column with no relation or constraint tied to
            ' Gruppen_id.
            Columns.Add(GruppenRow.ColAlteGruppenId, GetType(Integer))
            ' The column is named "itemID" with a lower-case i, while GmMacroTable uses "ItemID".
            Columns.Add(GruppenRow.ColItemId, GetType(Integer))
            Columns.Add(GruppenRow.ColMasterprojekt, GetType(String)).MaxLength = 50
            ' MasterPfad_ID shares the Integer type of Pfad_id in PfadeTable, but no DataRelation
            ' or foreign key is created here, so any integer is accepted.
            Columns.Add(GruppenRow.ColMasterPfadId, GetType(Integer))
            Columns.Add(GruppenRow.ColDefaultSuchId, GetType(Integer))
            Columns.Add(GruppenRow.ColDocking, GetType(Integer))
            ' GroupID holds up to 40 characters, the same as GroupID in GmGroupTable.
            Columns.Add(GruppenRow.ColGroupId, GetType(String)).MaxLength = 40
        End Sub

        ''' <summary>
        ''' Casts the base NewRow result; this works because NewRowFromBuilder creates only
        ''' GruppenRow instances.
        ''' </summary>
        Public Function NewRow() As GruppenRow
            Return CType(MyBase.NewRow, GruppenRow)
        End Function
        Protected Overrides Function GetRowType() As Type
            Return GetType(GruppenRow)
        End Function
        ''' <summary>
        ''' DataTable calls this whenever it builds a row, so every row in the table is a
        ''' GruppenRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New GruppenRow(builder)
        End Function
    End Class
    ''' <summary>
    ''' Declared at namespace level rather than nested, so code refers to it as GruppenRow directly,
    ''' unlike GmGroupTable.GmGroupRow.
    ''' </summary>
    Public Class GruppenRow : Inherits DataRow
        Public Const ColGruppenId As String = "Gruppen_id"
        Public Const ColGruppenname As String = "Gruppenname"
        Public Const ColPfadId As String = "Pfad_id"
        Public Const ColProgramm As String = "Programm"
        Public Const ColCfgDatei As String = "CFG_Datei"
        Public Const ColUserStatus As String = "UserStatus"
        Public Const ColGruppenStatus As String = "GruppenStatus"
        Public Const ColAlteGruppenId As String = "alte_Gruppen_id"
        Public Const ColItemId As String = "itemID"
        Public Const ColMasterprojekt As String = "Masterprojekt"
        Public Const ColMasterPfadId As String = "MasterPfad_ID"
        Public Const ColDefaultSuchId As String = "Default_SuchID"
        Public Const ColDocking As String = "Docking"
        Public Const ColGroupId As String = "GroupID"

        ''' <summary>
        ''' Friend keeps construction inside this assembly; rows come from GruppenTable.NewRow.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' The column holds an Integer. The getter returns its text form, and a value given to the
        ''' setter must convert to an integer or the assignment throws.
        ''' </summary>
        Public Property GruppenId() As String
            Get
                ' CStr turns the stored integer into its text, so a Gruppen_id of 7 comes back as
                ' "7". A row whose id is DBNull makes CStr throw.
                Return CStr(Me(ColGruppenId))
            End Get
            Set(ByVal value As String)
                ' The string is converted to the column's Integer type on assignment, so "12" is
                ' stored as 12.
                Me(ColGruppenId) = value
            End Set
        End Property
        Public Property Gruppenname() As String
            Get
                Return CStr(Me(ColGruppenname))
            End Get
            Set(ByVal value As String)
                Me(ColGruppenname) = value
            End Set
        End Property
        ''' <summary>
        ''' The Integer getters in this class use CInt, which throws while the column holds DBNull.
        ''' </summary>
        Public Property PfadId() As Integer
            Get
                Return CInt(Me(ColPfadId))
            End Get
            Set(ByVal value As Integer)
                Me(ColPfadId) = value
            End Set
        End Property
        ''' <summary>
        ''' Uses CStr, so it throws on DBNull, unlike GmGroupRow.ConfigFileName, which passes an
        ''' empty string to ConvertToString.
        ''' </summary>
        Public Property Programm() As String
            Get
                Return CStr(Me(ColProgramm))
            End Get
            Set(ByVal value As String)
                Me(ColProgramm) = value
            End Set
        End Property
        ''' <summary>
        ''' CFG_Datei is read with CStr as well and throws while the column is empty.
        ''' </summary>
        Public Property CfgDatei() As String
            Get
                Return CStr(Me(ColCfgDatei))
            End Get
            Set(ByVal value As String)
                Me(ColCfgDatei) = value
            End Set
        End Property
        Public Property UserStatus() As Integer
            Get
                Return CInt(Me(ColUserStatus))
            End Get
            Set(ByVal value As Integer)
                Me(ColUserStatus) = value
            End Set
        End Property
        Public Property GruppenStatus() As String
            Get
                Return CStr(Me(ColGruppenStatus))
            End Get
            Set(ByVal value As String)
                Me(ColGruppenStatus) = value
            End Set
        End Property
        Public Property AlteGruppenId() As Integer
            Get
                Return CInt(Me(ColAlteGruppenId))
            End Get
            Set(ByVal value As Integer)
                Me(ColAlteGruppenId) = value
            End Set
        End Property
        Public Property ItemId() As Integer
            Get
                Return CInt(Me(ColItemId))
            End Get
            Set(ByVal value As Integer)
                Me(ColItemId) = value
            End Set
        End Property
        Public Property Masterprojekt() As String
            Get
                Return CStr(Me(ColMasterprojekt))
            End Get
            Set(ByVal value As String)
                Me(ColMasterprojekt) = value
            End Set
        End Property
        ''' <summary>
        ''' Holds whatever integer is assigned; nothing here checks that a matching Pfad_id exists
        ''' in PfadeTable.
        ''' </summary>
        Public Property MasterPfadId() As Integer
            Get
                Return CInt(Me(ColMasterPfadId))
            End Get
            Set(ByVal value As Integer)
                Me(ColMasterPfadId) = value
            End Set
        End Property
        Public Property DefaultSuchId() As Integer
            Get
                Return CInt(Me(ColDefaultSuchId))
            End Get
            Set(ByVal value As Integer)
                Me(ColDefaultSuchId) = value
            End Set
        End Property
        Public Property Docking() As Integer
            Get
                Return CInt(Me(ColDocking))
            End Get
            Set(ByVal value As Integer)
                Me(ColDocking) = value
            End Set
        End Property
        ''' <summary>
        ''' Reads GroupID with CStr, so a row whose GroupID was never set throws here.
        ''' </summary>
        Public Property GroupId() As String
            Get
                Return CStr(Me(ColGroupId))
            End Get
            Set(ByVal value As String)
                Me(ColGroupId) = value
            End Set
        End Property
    End Class

End Namespace
