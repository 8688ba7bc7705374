Imports CynoDor.Contracts.Data

''' <summary>
''' Spalte einer Oracle-Tabelle (nach der C#-Fassung in 029). Das Setzen von DataType bestimmt
''' Type, Format und Searchable neu; Länge und Nachkommastellen sind daher vorher zu setzen.
''' </summary>
Public Class OraColumn
	Implements IColumn

#Region "Properties"

	Public Property Name As String Implements IColumn.Name
	Public Property DisplayName As String Implements IColumn.DisplayName

	Private _dataType As String
	Public Property DataType As String Implements IColumn.DataType
		Get
			Return _dataType
		End Get
		Set(value As String)
			_dataType = value
			GetFormat()
		End Set
	End Property

	Public Property [Type] As Type Implements IColumn.Type
	Public Property DataTypeLength As Integer Implements IColumn.DataTypeLength
	Public Property DataTypeDecimalplaces As Integer Implements IColumn.DataTypeDecimalplaces
	Public Property DefaultOrder As Integer Implements IColumn.DefaultOrder
	Public Property IsPrimaryKey As Boolean Implements IColumn.IsPrimaryKey
	Public Property Format As String Implements IColumn.Format
	Public Property Searchable As Boolean Implements IColumn.Searchable

#End Region

#Region "Konstruktoren"

	Public Sub New()
		Me.New("")
	End Sub

	Public Sub New(pName As String)
		Me.New(pName, pName)
	End Sub

	''' <summary>
	''' DefaultOrder -1: keine Standard-Sortierposition.
	''' </summary>
	Public Sub New(pName As String, pDisplayName As String)
		Name = pName
		DisplayName = pDisplayName
		DefaultOrder = -1
	End Sub

#End Region

#Region "Methoden"

	Public Overrides Function ToString() As String Implements IColumn.ToString
		Return DisplayName
	End Function

	''' <summary>
	''' Spalten gleichen sich allein über den Namen (groß/klein genau).
	''' </summary>
	Public Overloads Function Equals(col As IColumn) As Boolean Implements IColumn.Equals
		Return col IsNot Nothing AndAlso (ReferenceEquals(Me, col) OrElse col.Name = Name)
	End Function

	Public Overloads Function Equals(col As String) As Boolean Implements IColumn.Equals
		Return col = Name
	End Function

	Public Overrides Function Equals(obj As Object) As Boolean Implements IColumn.Equals
		If obj Is Nothing Then Return False
		If TypeOf obj Is String Then Return Equals(CStr(obj))
		Return Equals(TryCast(obj, OraColumn))
	End Function

	Public Overrides Function GetHashCode() As Integer
		Return If(Name, "").GetHashCode
	End Function

	''' <summary>
	''' NUMBER ohne Nachkommastellen richtet sich nach der Genauigkeit (10 = Integer, 19 = Long);
	''' unbekannte Typen sind nicht durchsuchbarer Text.
	''' </summary>
	Private Sub GetFormat()
		Select Case DataType.ToLower
			Case "date"
				[Type] = GetType(DateTime) : Format = "{0:d}" : Searchable = True
			Case "datetime", "datetime2"
				[Type] = GetType(DateTime) : Format = "{0:G}" : Searchable = True
			Case "number"
				If DataTypeDecimalplaces <> 0 Then
					[Type] = GetType(Decimal) : Searchable = True
					Return
				End If
				Select Case DataTypeLength
					Case 1
						[Type] = GetType(Boolean) : Searchable = True
					Case 3
						[Type] = GetType(Byte) : Searchable = True
					Case 6
						[Type] = GetType(Short) : Searchable = True
					Case 10
						[Type] = GetType(Integer) : Searchable = True
					Case 19
						[Type] = GetType(Long) : Searchable = True
				End Select
			Case "decimal", "numeric"
				[Type] = GetType(Decimal) : Searchable = True
			Case "float"
				[Type] = GetType(Double) : Searchable = True
			Case "int", "smallint", "integer"
				[Type] = GetType(Integer) : Searchable = True
			Case "bigint"
				[Type] = GetType(Long) : Searchable = True
			Case "varchar2", "char", "varchar", "nchar", "nvarchar", "nvarchar2"
				[Type] = GetType(String) : Searchable = True
			Case Else
				' sdo_geometry, geometry, geography, st_annotation_text und Unbekanntes
				[Type] = GetType(String) : Searchable = False
		End Select
	End Sub

#End Region

End Class
