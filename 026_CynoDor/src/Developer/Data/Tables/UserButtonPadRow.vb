Namespace Developer.Data.Tables
''' <summary>
''' Typed access to a UserButtonPad row. Getters convert with CStr, CInt, CDbl or CBool, so a DBNull
''' value throws InvalidCastException.
''' </summary>
Public Class UserButtonPadRow
    Inherits DataRow

    ''' <summary>
    ''' Exposes one button-pad row as typed properties: a name, a dock value, an X/Y position, a
    ''' width, an ordering value and two flags. Each property reads and writes its column through
    ''' Item with the matching Col constant. On read, it converts with the VB cast that fits the
    ''' property's type.
    ''' </summary>
    Public Const ColPadName As String = "Pad_Name"
    Public Const ColPadDock As String = "Pad_Dock"
    Public Const ColPadX As String = "Pad_X"
    Public Const ColPadY As String = "Pad_Y"
    Public Const ColPadWidth As String = "Pad_Width"
    Public Const ColPadShow As String = "Pad_Show"
    Public Const ColStatus As String = "Status"
    Public Const ColTableOrder As String = "TableOrder"

    ''' <summary>
    ''' Friend constructor: rows come from UserButtonPadTable through its DataRowBuilder.
    ''' </summary>
    Friend Sub New(builder As DataRowBuilder)
        MyBase.New(builder)
    End Sub

    Public Property PadName As String
        Get
            Return CStr(Me.Item(ColPadName))
        End Get
        Set(Value As String)
            Me.Item(ColPadName) = Value
        End Set
    End Property

    Public Property PadDock As Integer
        Get
            Return CInt(Me.Item(ColPadDock))
        End Get
        Set(Value As Integer)
            ' The DataRow indexer converts the Integer to the column's DataType, and a value the
            ' column cannot take throws ArgumentException.
            Me.Item(ColPadDock) = Value
        End Set
    End Property

    Public Property PadX As Double
        Get
            ' CDbl keeps fractions, so a stored 12.75 reads as 12.75. The Integer properties such
            ' as PadWidth round it instead: CInt(12.75) gives 13.
            Return CDbl(Me.Item(ColPadX))
        End Get
        Set(Value As Double)
            Me.Item(ColPadX) = Value
        End Set
    End Property

    Public Property PadY As Double
        Get
            Return CDbl(Me.Item(ColPadY))
        End Get
        Set(Value As Double)
            Me.Item(ColPadY) = Value
        End Set
    End Property

    Public Property PadWidth As Integer
        Get
            Return CInt(Me.Item(ColPadWidth))
        End Get
        Set(Value As Integer)
            Me.Item(ColPadWidth) = Value
        End Set
    End Property

    Public Property TableOrder As Integer
        Get
            Return CInt(Me.Item(ColTableOrder))
        End Get
        Set(Value As Integer)
            Me.Item(ColTableOrder) = Value
        End Set
    End Property

    Public Property PadShow As Boolean
        Get
            ' CBool reads 0 as False and any other number as True, so a column holding 1 or -1
            ' reads as True either way.
            Return CBool(Me.Item(ColPadShow))
        End Get
        Set(Value As Boolean)
            Me.Item(ColPadShow) = Value
        End Set
    End Property

    Public Property Status As Boolean
        Get
            Return CBool(Me.Item(ColStatus))
        End Get
        Set(Value As Boolean)
            Me.Item(ColStatus) = Value
        End Set
    End Property

End Class
End Namespace
