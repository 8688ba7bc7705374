' Defines a typed table of label settings and a row class with one property per column. Column
' names come from the row's constants. The types and lengths set here bound what the properties
' may store: for example, DataText rejects strings over 32 characters and DataSelect rejects
' strings over 254. GetRowType and NewRowFromBuilder make MyBase.NewRow produce GmStaticLabelRow,
' which the typed NewRow casts to.
Imports System.Data
Namespace Developer.Data.Tables
    Public Class GmStaticLabelTable : Inherits DataTable
        Public Const Name As String = "GmStaticLabel"

        Public Sub New()
            TableName = Name

            ' MaxLength applies only to the string columns; the Integer and Boolean columns carry
            ' no limit. No column sets a default value, so every field starts as DBNull in a new
            ' row.
            Columns.Add(GmStaticLabelRow.ColGroupId, GetType(String)).MaxLength = 40
            Columns.Add(GmStaticLabelRow.ColApplicationName, GetType(String)).MaxLength = 50
            Columns.Add(GmStaticLabelRow.ColMapLayer, GetType(String)).MaxLength = 32
            Columns.Add(GmStaticLabelRow.ColSort, GetType(Integer))
            Columns.Add(GmStaticLabelRow.ColDataText, GetType(String)).MaxLength = 32
            Columns.Add(GmStaticLabelRow.ColDataMax, GetType(Integer))
            Columns.Add(GmStaticLabelRow.ColDataSelect, GetType(String)).MaxLength = 254
            Columns.Add(GmStaticLabelRow.ColDataShow, GetType(Boolean))
        End Sub

        ''' <summary>
        ''' Typed wrapper over the base NewRow. The row it returns is detached until added to Rows.
        ''' </summary>
        Public Function NewRow() As GmStaticLabelRow
            Return CType(MyBase.NewRow(), GmStaticLabelRow)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(GmStaticLabelRow)
        End Function
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New GmStaticLabelRow(builder)
        End Function
    End Class
    ''' <summary>
    ''' Declared beside the table rather than nested inside it, so other code uses it as
    ''' GmStaticLabelRow directly.
    ''' </summary>
    Public Class GmStaticLabelRow : Inherits DataRow
        Public Const ColGroupId As String = "GroupID"
        Public Const ColApplicationName As String = "ApplicationName"     '"ApplicationName"
        Public Const ColMapLayer As String = "MapLayer"     '"MapLayer"
        Public Const ColSort As String = "Sort"     '"Sort"
        Public Const ColDataText As String = "DataText"     '"DataText"
        Public Const ColDataMax As String = "DataMax"     '"DataMax"
        Public Const ColDataSelect As String = "DataSelect"
        Public Const ColDataShow As String = "DataShow"     '"DataShow"

        ''' <summary>
        ''' Friend, so only code in this assembly, such as the table's NewRowFromBuilder, can create
        ''' rows.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property GroupId() As String
            Get
                Return CStr(Me(ColGroupId))
            End Get
            Set(ByVal value As String)
                Me(ColGroupId) = value
            End Set
        End Property
        Public Property ApplicationName() As String
            Get
                Return CStr(Me(ColApplicationName))
            End Get
            Set(ByVal value As String)
                Me(ColApplicationName) = value
            End Set
        End Property
        Public Property MapLayer() As String
            Get
                Return CStr(Me(ColMapLayer))
            End Get
            Set(ByVal value As String)
                Me(ColMapLayer) = value
            End Set
        End Property
        ''' <summary>
        ''' Sort, DataMax and DataShow are read with CInt or CBool, which throw on DBNull. Check
        ''' IsNull with the matching constant when a row may be incomplete.
        ''' </summary>
        Public Property Sort() As Integer
            Get
                Return CInt(Me(ColSort))
            End Get
            Set(ByVal value As Integer)
                Me(ColSort) = value
            End Set
        End Property
        Public Property DataText() As String
            Get
                Return CStr(Me(ColDataText))
            End Get
            Set(ByVal value As String)
                Me(ColDataText) = value
            End Set
        End Property
        Public Property DataMax() As Integer
            Get
                Return CInt(Me(ColDataMax))
            End Get
            Set(ByVal value As Integer)
                Me(ColDataMax) = value
            End Set
        End Property
        ''' <summary>
        ''' Setting a value longer than 254 characters raises an exception from the column rather
        ''' than cutting the text.
        ''' </summary>
        Public Property DataSelect() As String
            Get
                Return CStr(Me(ColDataSelect))
            End Get
            Set(ByVal value As String)
                Me(ColDataSelect) = value
            End Set
        End Property
        Public Property DataShow() As Boolean
            Get
                Return CBool(Me(ColDataShow))
            End Get
            Set(ByVal value As Boolean)
                Me(ColDataShow) = value
            End Set
        End Property
    End Class
End Namespace
