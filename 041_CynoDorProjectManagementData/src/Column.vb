' Describes one table column: its name, caption, source database type name, length and decimal
' places. From those it derives a .NET Type, a display format string and a Searchable flag. Each
' setter for DataType, DataTypeLength and DataTypeDecimalplaces re-runs GetFormat, so the derived
' values follow whichever of those setters ran last. Columns compare equal by Name alone, whether
' against another Column or a plain string. A column can be turned into an ADO.NET DataColumn or a
' ColumnInfo object.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.CompilerServices
Imports CynoDor.Contracts.Data
Imports CynoDor.Extensions
Imports CynoDor.Extensions.ObjectExtensions
Imports CynoDor.Res.Strings

Public Class Column
    Implements IColumn

    Public Property Name As String _
    Implements IColumn.Name
    Dim _displayName As String

    ''' <summary>
    '''     Datentyp
    ''' </summary>
    Dim _dataType As String

    Public Property DisplayName As String _
    Implements IColumn.DisplayName
        Get
            Return _displayName
        End Get
        Set
            _displayName = Value

            ' The setter only ever switches IsSpatial on. Renaming the caption away from OBJECT
            ' later leaves the flag True.
            If StringExtensions.IsEqual(Value, "OBJECT", True) Then IsSpatial = True
        End Set
    End Property


    Public Property DataType As String _
    Implements IColumn.DataType
        Get
            Return _dataType
        End Get
        Set
            _dataType = Value

            ' Re-derives Type, Format and Searchable from the new type name together with the
            ' current length and decimal places. For "number", the result depends on values set
            ' earlier: with length still 0 and no decimal places, nothing is derived until
            ' DataTypeLength is set.
            GetFormat()
        End Set
    End Property

    ''' <summary>
    ''' This is usually filled in by GetFormat, but it can be assigned directly; the next run of
    ''' GetFormat replaces it.
    ''' </summary>
    Public Property Type As Type _
    Implements IColumn.Type

    Dim _dataTypeLength As Integer
    Public Property DataTypeLength As Integer _
    Implements IColumn.DataTypeLength
        Get
            Return _dataTypeLength
        End Get
        Set
            _dataTypeLength = Value

            GetFormat()
        End Set
    End Property

    ''' <summary>
    '''     Nachkommastellen für Double- und Decimalwerte
    ''' </summary>
    Dim _dataTypeDecimalplaces As Integer

    Public Property DataTypeDecimalplaces As Integer _
    Implements IColumn.DataTypeDecimalplaces
        Get
            Return _dataTypeDecimalplaces
        End Get
        Set
            _dataTypeDecimalplaces = Value

            GetFormat()
        End Set
    End Property
    Public Property DefaultOrder As Integer _
    Implements IColumn.DefaultOrder

    Public Property IsPrimaryKey As Boolean _
    Implements IColumn.IsPrimaryKey

    ''' <summary>
    ''' This is a composite format string such as "{0:d}". Only the date type names set it; the
    ''' other mappings leave the previous Format in place.
    ''' </summary>
    Public Property Format As String _
    Implements IColumn.Format

    Public Property Searchable As Boolean _
    Implements IColumn.Searchable

    ''' <summary>
    ''' This is not part of IColumn. The copy constructor reproduces it only through the DisplayName
    ''' setter.
    ''' </summary>
    Public Property IsSpatial As Boolean

    #Region "Ctor"

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' Creates a column whose name and caption are both empty.
        Me.New("")
    End Sub

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="pName">Spaltenname</param>
    Public Sub New(pName As String)
        ' The caption defaults to the column name.
        Me.New(pName, pName)
    End Sub

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="pName">Der Spaltenname</param>
    ''' <param name="pDisplayName">Der Anzeigename der Spalte</param>
    Public Sub New(pName As String, pDisplayName As String)
        Name = pName
        DisplayName = pDisplayName
        ' Both name-based constructors start DefaultOrder at -1. ToColumnInfo passes it on as
        ' SequenceNumber.
        DefaultOrder = -1
    End Sub

    Public Sub New(col As IColumn)
        Name = col.Name
        DisplayName = col.DisplayName
        ' DataType, DataTypeLength and DataTypeDecimalplaces each run GetFormat. So the Type
        ' copied on the next line is replaced again whenever the mapping matches. It survives only
        ' if DataType is Nothing or a "number" length hits no case.
        DataType = col.DataType
        Type = col.Type
        DataTypeLength = col.DataTypeLength
        DataTypeDecimalplaces = col.DataTypeDecimalplaces
        DefaultOrder = col.DefaultOrder
        IsPrimaryKey = col.IsPrimaryKey
        ' Format and Searchable are assigned after the last GetFormat run, so they keep the source
        ' column's values.
        Format = col.Format
        Searchable = col.Searchable

    End Sub

    #End Region

    #Region "Methods"


    ''' <summary>
    ''' Returns the caption, so lists and combo boxes show DisplayName.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IColumn.ToString
        Return DisplayName
    End Function

    Public Overloads Function Equals(col As IColumn) As Boolean Implements IColumn.Equals
        If Object.ReferenceEquals(Nothing, col) Then Return False
        If Object.ReferenceEquals(Me, col) Then Return True

        ' Only the names are compared. Two columns with different types but the same Name are
        ' equal.
        Return col.Name = Name
    End Function

    Public Overloads Function Equals(col As String) As Boolean Implements IColumn.Equals
        Return col = Name
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean Implements IColumn.Equals
        ' A string is matched against Name, so a column named "Id" equals "Id".
        If TypeOf obj Is String Then Return Equals(CStr(obj))

        ' Any other object, including an IColumn that is not a Column, gives False.
        Dim l = TryCast(obj, Column)

        Return l.IsNotNull() AndAlso Equals(CType(l, IColumn))
    End Function

    Public Function ToDataColumn() As DataColumn
        ' Type must already be set, typically through DataType, before a DataColumn is built.
        Dim col As New DataColumn(Name, Type) With {.Caption = DisplayName}

        Try
            ' The length limit is applied to String columns only. If setting it fails, the error
            ' is logged and the DataColumn is still returned without a MaxLength.
            If DataTypeLength > 0 AndAlso Type Is GetType(String) Then col.MaxLength = DataTypeLength
        Catch ex As Exception
            Fehler.Protocol.Write(ex)
        End Try

        Return col
    End Function

    Public Function ToColumnInfo() As ColumnInfo
        ' Type.FullName is read, so Type must be set. DefaultOrder becomes SequenceNumber.
        Return New ColumnInfo With {.Name = Name _
                                    , .DisplayName = DisplayName _
                                    , .NetType = Type.FullName _
                                    , .DataType = DataType _
                                    , .DataTypeDecimals = DataTypeDecimalplaces _
                                    , .DataTypeLength = DataTypeLength _
                                    , .Format = Format _
                                    , .SequenceNumber = DefaultOrder _
                                    , .IsPrimaryKey = IsPrimaryKey _
                                    , .IsSpatial = IsSpatial
                                    }
    End Function

#End Region

    Private Sub GetFormat()
        ' With no type name, the current Type, Format and Searchable stay as they are.
        If DataType.IsNull() Then Exit Sub

        ' Matching ignores case, so "NVARCHAR" maps to a searchable String just as "nvarchar"
        ' does.
        Select Case DataType.ToLower
            Case "date"
                Type = GetType(Date)
                ' "d" is the short date pattern and "G" is date plus long time, both in the
                ' current culture.
                Format = "{0:d}"
                Searchable = True

            Case "datetime", "datetime2"
                Type = GetType(Date)
                Format = "{0:G}"
                Searchable = True

            Case "bit", "logical"
                Type = GetType(Boolean)
                Searchable = True

            Case "decimal", "numeric"
                Type = GetType(Decimal)
                Searchable = True

            Case "number"
                ' A "number" with decimal places (for example length 12, scale 2) becomes Decimal.
                ' Otherwise the length picks an integer width: length 10 gives Integer and length
                ' 19 gives Int64.
                If ValueTypeExtensions.IsNotEmpty(DataTypeDecimalplaces) Then
                    Type = GetType(Decimal)
                    Searchable = True
                Else
                    Select Case DataTypeLength
                        Case 1 'boolean
                            Type = GetType(Boolean)
                            Searchable = True
                        Case 3 'byte
                            Type = GetType(Byte)
                            Searchable = True
                        Case 6 'short
                            Type = GetType(Short)
                            Searchable = True
                        Case 10 'int
                            Type = GetType(Integer)
                            Searchable = True

                        Case 19 'int64
                            Type = GetType(Int64)
                            ' Any other length matches no case and leaves Type, Format and
                            ' Searchable unchanged.
                            Searchable = True
                    End Select
                End If

            Case "float"
                Type = GetType(Double)
                Searchable = True

            Case "int", "smallint", "integer"
                Type = GetType(Integer)
                Searchable = True

            Case "bigint"
                Type = GetType(Int64)
                Searchable = True

            Case "char", "varchar", "nchar", "nvarchar", "varchar2", "nvarchar2"
                Type = GetType(String)
                Searchable = True

            ' Spatial types are held as String and are not searchable. IsSpatial is not set here;
            ' only the DisplayName setter sets it.
            Case "geometry", "geography", "sdo_geometry", "st_annotation_text"
                Type = GetType(String)
                Searchable = False

            Case "xml"
                Type = GetType(String)
                Searchable = False

            Case "filestream"
                Type = GetType(Object)
                Searchable = False

            ' Unrecognised type names fall back to a non-searchable String.
            Case Else
                Type = GetType(String)
                Searchable = False
        End Select
    End Sub
End Class
