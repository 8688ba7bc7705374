Namespace Developer.Data.Tables
''' <summary>
''' Typed access to a relation row, created only through a DataRowBuilder. Getters cast with CInt,
''' CStr or CBool, so DBNull throws InvalidCastException and a missing column throws
''' ArgumentException.
''' </summary>
Public Class RelationenRow

    Inherits DataRow

    ''' <summary>
    ''' Wraps one relation row so that callers read and write its nineteen columns as typed
    ''' properties instead of indexing by name and casting. Each property pairs with a Col constant
    ''' here. Both its getter and setter index the row through the default Item(String) with that
    ''' constant, so renaming a column means changing only its constant. Nothing here checks that
    ''' the owning table actually defines these columns, so a mismatch surfaces only when a property
    ''' is touched.
    ''' </summary>
    Public Const ColGruppenId As String = "Gruppen_id"
    Public Const ColTableId As String = "Table_id"
    Public Const ColId As String = "id"
    Public Const ColPfadId As String = "Pfad_id"
    Public Const ColRelation As String = "Relation"
    Public Const ColTabelle As String = "Tabelle"
    Public Const ColStyle1 As String = "Style1"
    Public Const ColStyle2 As String = "Style2"
    Public Const ColStyle3 As String = "Style3"
    Public Const ColStyle4 As String = "Style4"
    Public Const ColAccess As String = "Access"
    Public Const ColTempTabelle As String = "Temp_Tabelle"
    Public Const ColThematisch As String = "Thematisch"
    Public Const ColMaster As String = "Master"
    Public Const ColDbId As String = "DB_ID"
    Public Const ColDsn As String = "DSN"
    Public Const ColGruppenName As String = "GruppenName"
    Public Const ColDataBasePathId As String = "DataBasePathID"
    Public Const ColOpen As String = "Open"

    ''' <summary>
    ''' Friend keeps outside code from creating rows directly; they must come from a DataRowBuilder,
    ''' which only the DataTable machinery supplies.
    ''' </summary>
    Friend Sub New(builder As DataRowBuilder)
        MyBase.New(builder)
    End Sub

    Public Property GruppenId As Integer
        Get
            ' CInt rounds a fractional stored value to the nearest even integer on ties, so 2.5
            ' reads as 2 and 3.5 reads as 4. A numeric string such as "7" converts, and a
            ' non-numeric one throws InvalidCastException.
            Return CInt(Me(ColGruppenId))
        End Get
        Set(Value As Integer)
            ' The DataRow indexer converts the value to the column's own DataType and throws
            ' ArgumentException when it cannot, so the setters add no checks of their own.
            Me(ColGruppenId) = Value
        End Set
    End Property

    ''' <summary>
    ''' CStr turns a numeric stored value into its text form.
    ''' </summary>
    Public Property TableId As String
        Get
            Return CStr(Me(ColTableId))
        End Get
        Set(Value As String)
            Me(ColTableId) = Value
        End Set
    End Property

    ''' <summary>
    ''' Column lookup by name falls back to a case-insensitive match when no exact name exists.
    ''' </summary>
    Public Property Id As Integer
        Get
            Return CInt(Me(ColId))
        End Get
        Set(Value As Integer)
            Me(ColId) = Value
        End Set
    End Property


    Public Property PfadId As Integer
        Get
            Return CInt(Me(ColPfadId))
        End Get
        Set(Value As Integer)
            Me(ColPfadId) = Value
        End Set
    End Property


    Public Property Relation As String
        Get
            ' A caller that may meet an unset value should test IsNull(ColRelation) first, because
            ' this getter has no fallback value.
            Return CStr(Me(ColRelation))
        End Get
        Set(Value As String)
            Me(ColRelation) = Value
        End Set
    End Property


    Public Property Tabelle As String
        Get
            Return CStr(Me(ColTabelle))
        End Get
        Set(Value As String)
            Me(ColTabelle) = Value
        End Set
    End Property

    Public Property Style1 As String
        Get
            Return CStr(Me(ColStyle1))
        End Get
        Set(Value As String)
            Me(ColStyle1) = Value
        End Set
    End Property
    Public Property Style2 As String
        Get
            Return CStr(Me(ColStyle2))
        End Get
        Set(Value As String)
            Me(ColStyle2) = Value
        End Set
    End Property
    Public Property Style3 As String
        Get
            Return CStr(Me(ColStyle3))
        End Get
        Set(Value As String)
            Me(ColStyle3) = Value
        End Set
    End Property
    Public Property Style4 As String
        Get
            Return CStr(Me(ColStyle4))
        End Get
        Set(Value As String)
            Me(ColStyle4) = Value
        End Set
    End Property
    Public Property Access As String
        Get
            Return CStr(Me(ColAccess))
        End Get
        Set(Value As String)
            Me(ColAccess) = Value
        End Set
    End Property
    Public Property TempTabelle As String
        Get
            Return CStr(Me(ColTempTabelle))
        End Get
        Set(Value As String)
            Me(ColTempTabelle) = Value
        End Set
    End Property
    Public Property Thematisch As String
        Get
            Return CStr(Me(ColThematisch))
        End Get
        Set(Value As String)
            Me(ColThematisch) = Value
        End Set
    End Property
    ''' <summary>
    ''' CBool reads zero as False and any other number as True.
    ''' </summary>
    Public Property Master As Boolean
        Get
            ' A stored string converts only when it reads as True, False or a number, so "yes"
            ' throws InvalidCastException.
            Return CBool(Me(ColMaster))
        End Get
        Set(Value As Boolean)
            Me(ColMaster) = Value
        End Set
    End Property
    Public Property DbId As Integer
        Get
            Return CInt(Me(ColDbId))
        End Get
        Set(Value As Integer)
            Me(ColDbId) = Value
        End Set
    End Property
    Public Property Dsn As Integer
        Get
            Return CInt(Me(ColDsn))
        End Get
        Set(Value As Integer)
            Me(ColDsn) = Value
        End Set
    End Property
    Public Property Gruppenname As String
        Get
            Return CStr(Me(ColGruppenName))
        End Get
        Set(Value As String)
            Me(ColGruppenName) = Value
        End Set
    End Property
    Public Property DataBasePathId As String
        Get
            Return CStr(Me(ColDataBasePathId))
        End Get
        Set(Value As String)
            Me(ColDataBasePathId) = Value
        End Set
    End Property
    Public Property Open As Boolean
        Get
            ' Open uses the same conversion as Master, so 0 reads False and both 1 and -1 read
            ' True.
            Return CBool(Me(ColOpen))
        End Get
        Set(Value As Boolean)
            Me(ColOpen) = Value
        End Set
    End Property

End Class
End Namespace
