' Describes a database column for the IColumn contract. Assigning DataType runs GetFormat, which
' derives the .NET Type, the SqlDbType, the display format and the Searchable flag from the SQL
' type name. Equality and hashing depend on Name alone, so columns with the same name but
' different display names or types compare equal. The constructors chain so that a name-only
' column uses its name as the display name, and DefaultOrder starts at -1.
Imports System.Data.SqlClient
Imports CynoDor.Contracts.Data

Public Class SqlColumn
  Implements IColumn
  Public Property Name As String Implements IColumn.Name
  Public Property DisplayName As String Implements IColumn.DisplayName
  Private _dataType As String
  ''' <summary>
  ''' The setter stores the value and then calls GetFormat, so any Type, SqlType or Searchable
  ''' assigned before DataType is overwritten. Format is set only for date kinds, so other types
  ''' keep whatever Format held before.
  ''' </summary>
  Public Property DataType As String Implements IColumn.DataType
    Get
      Return _dataType
    End Get
    Set(value As String)
      _dataType = value
      GetFormat()
    End Set
  End Property
  Public Property Type As Type Implements IColumn.Type
  Public Property DataTypeLength As Integer Implements IColumn.DataTypeLength
  Public Property DataTypeDecimalplaces As Integer Implements IColumn.DataTypeDecimalplaces
  Public Property DefaultOrder As Integer Implements IColumn.DefaultOrder
  Public Property IsPrimaryKey As Boolean Implements IColumn.IsPrimaryKey
  Public Property Format As String Implements IColumn.Format
  Public Property Searchable As Boolean Implements IColumn.Searchable
  Public Property SqlType As SqlDbType

  Public Sub New()
    Me.New("")
  End Sub
  Public Sub New(ByVal name As String)
    Me.New(name, name)
  End Sub
  Public Sub New(ByVal name As String, ByVal displayName As String)
    Me.Name = name
    Me.DisplayName = displayName
    DefaultOrder = -1
  End Sub

  Public Overrides Function ToString() As String Implements IColumn.ToString
    Return DisplayName
  End Function

  Public Overloads Function Equals(col As IColumn) As Boolean Implements IColumn.Equals
    If ReferenceEquals(Nothing, col) Then
      Return False
    End If

    If ReferenceEquals(Me, col) Then
      Return True
    End If

    ' Only the names are compared; DisplayName, DataType and key flags play no part.
    Return col.Name = Name
  End Function
  Public Overloads Function Equals(col As String) As Boolean Implements IColumn.Equals
    Return col = Name
  End Function
  Public Overrides Function Equals(obj As Object) As Boolean Implements IColumn.Equals
    ' A string argument is compared with Name, so Equals("Id") is true for a column named Id.
    If TypeOf obj Is String Then
      Return Equals(CType(obj, String))
    End If

    ' TryCast yields Nothing for any IColumn that is not a SqlColumn, so such objects are never
    ' equal here.
    Dim other As IColumn = TryCast(obj, SqlColumn)
    Return other.IsNotNull() AndAlso Equals(other)
  End Function
  Public Overrides Function GetHashCode() As Integer
    ' If(Name, "") stops a Nothing name from failing, and hashing by Name matches the equality
    ' rules.
    Return If(Name, "").GetHashCode
  End Function

  Private Sub GetFormat()
    ' Lowercasing makes the match case-insensitive: "NVarChar" becomes "nvarchar" and maps to
    ' String and NVarChar. Note that "datetime2" falls under SqlDbType.DateTime.
    Select Case DataType.ToLower()
      Case "date"
        Type = GetType(DateTime)
        SqlType = SqlDbType.Date
        Format = "{0:d}"
        Searchable = True
      Case "datetime", "datetime2"
        Type = GetType(DateTime)
        SqlType = SqlDbType.DateTime
        Format = "{0:G}"
        Searchable = True
      Case "bit", "logical"
        Type = GetType(Boolean)
        SqlType = SqlDbType.Bit
        Searchable = True
      Case "decimal", "numeric"
        Type = GetType(Decimal)
        SqlType = SqlDbType.Decimal
        Searchable = True
      Case "float"
        Type = GetType(Double)
        SqlType = SqlDbType.Float
        Searchable = True
      Case "int", "smallint", "integer"
        Type = GetType(Integer)
        SqlType = SqlDbType.Int
        Searchable = True
      Case "bigint"
        Type = GetType(Long)
        SqlType = SqlDbType.BigInt
        Searchable = True
      Case "char", "varchar"
        Type = GetType(String)
        SqlType = SqlDbType.VarChar
        Searchable = True
      Case "nchar", "nvarchar"
        Type = GetType(String)
        SqlType = SqlDbType.NVarChar
        Searchable = True
      ' Spatial types map to Udt, are exposed as String, and are excluded from search.
      Case "geometry", "geography"
        Type = GetType(String)
        SqlType = SqlDbType.Udt
        Searchable = False
      ' An unmatched name such as "xml" falls back to String and VarChar but is not searchable.
      Case Else
        Type = GetType(String)
        SqlType = SqlDbType.VarChar
        Searchable = False
    End Select
  End Sub

  Public ReadOnly Property IsGeom As Boolean
    Get
      ' This compares case-insensitively, matching the lowercasing GetFormat applies.
      Return New String() {"geometry", "geography"}.Contains(DataType, StringComparer.OrdinalIgnoreCase)
    End Get
  End Property
End Class
