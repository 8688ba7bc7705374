' Wraps column metadata from a ColumnInfo in an IColumn implementation that carries display,
' format and search flags. It also supplies a list type that enumerates its items as IColumn, and
' two comparers that order by sequence number. A TableColumn is normally filled by assigning
' SourceColumn, which copies each field and turns nullable values into 0 or False. Equality and
' ToString work on the column's Name and DisplayName.
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data
Imports CynoDor.Data
Imports CynoDor.Extensions

Public Class TableColumn
	Implements IColumn

#Region " Properties "

	Public Property Name As String Implements IColumn.Name
	Public Property ColumnInfoID As Guid
	Public Property DisplayName As String Implements IColumn.DisplayName

	''' <summary>
	''' Backing field for DataType, whose setter also adjusts Format.
	''' </summary>
	Private _dataType As String

	Public Property DataType As String Implements IColumn.DataType
		Get
			Return _dataType
		End Get
		Set(Value As String)
			' The value is stored before the Select reads it back, so DataType must not be
			' Nothing, because ToLower would then throw. For example, "DateTime2" lowers to
			' "datetime2" and sets Format to "{0:G}", while "int" leaves Format unchanged.
			_dataType = Value
			Select Case Me.DataType.ToLower
				Case "date"
					Format = "{0:d}"
				Case "datetime", "datetime2"
					Format = "{0:G}"
			End Select
		End Set
	End Property

	Public Property Type As Type Implements IColumn.Type
	Public Property DataTypeLength As Integer Implements IColumn.DataTypeLength
	Public Property DataTypeDecimalplaces As Integer Implements IColumn.DataTypeDecimalplaces
	Public Property DefaultOrder As Integer Implements IColumn.DefaultOrder

	Public Property IsPrimaryKey As Boolean Implements IColumn.IsPrimaryKey

	Public Property Format As String Implements IColumn.Format
	Public Property HasFileLink As Boolean
	Public Property HasHyperLink As Boolean
	Public Property HasPictureHeaderLink As Boolean

	Public Property Searchable As Boolean Implements IColumn.Searchable
	Public Property IsForEqualitySearch As Boolean
	Public Property IsForFileCard As Boolean
	Public Property IsIncludedInQuery As Boolean

	''' <summary>
	''' TableID and Index are plain public fields, and SourceColumn fills both.
	''' </summary>
	Public TableID As Guid
	Public Index As Integer
#End Region

#Region " Constructor "

	Public Sub New()
	End Sub

	Public Sub New(source As ColumnInfo)
		Me.SourceColumn = source
	End Sub

#End Region

	''' <summary>
	''' Write-only property: assigning a ColumnInfo copies its values, and no reference to the
	''' source is kept here.
	''' </summary>
	Public WriteOnly Property SourceColumn As ColumnInfo
		Set(value As ColumnInfo)
			With value
				Me.ColumnInfoID = .ColumnInfoID
				Me.DataType = .DataType
				' GetValueOrDefault turns a missing nullable value into 0 or False. For example, a
				' DataTypeDecimals of NULL gives DataTypeDecimalplaces = 0.
				Me.DataTypeDecimalplaces = .DataTypeDecimals.GetValueOrDefault()
				Me.DataTypeLength = .DataTypeLength.GetValueOrDefault()
				Me.DisplayName = .DisplayName
				' Format is copied after DataType, so the source's Format replaces whatever the
				' DataType setter chose, including when the source value is Nothing.
				Me.Format = .Format
				Me.HasFileLink = .HasFileLink.GetValueOrDefault()
				Me.HasHyperLink = .HasHyperlink.GetValueOrDefault()
				Me.HasPictureHeaderLink = .HasPictureHeaderLink.GetValueOrDefault()
				Me.IsForEqualitySearch = .IsForEqualitySearch.GetValueOrDefault()
				Me.IsForFileCard = .IsForFileCard.GetValueOrDefault()
				' The source's IsForSearchDialog flag is stored as Searchable.
				Me.Searchable = .IsForSearchDialog.GetValueOrDefault()
				Me.IsIncludedInQuery = .IsIncludedInQuery.GetValueOrDefault()
				Me.IsPrimaryKey = .IsPrimaryKey.GetValueOrDefault()
				Me.Name = .Name
				Me.Type = .Type
				Me.DefaultOrder = .SequenceNumber
				' Requires .Table to be set on the source ColumnInfo.
				Me.TableID = .Table.TableID
				Me.Index = .Index.GetValueOrDefault()
			End With
		End Set
	End Property

	Public Overrides Function ToString() As String Implements IColumn.ToString
		' Shows DisplayName when it is not empty and otherwise falls back to Name.
		Return If(Me.DisplayName.IsNotEmpty(), Me.DisplayName, Me.Name)
	End Function

	''' <summary>
	''' Two columns are equal when their Names match. No other property is compared.
	''' </summary>
	Public Overloads Function Equals(col As IColumn) As Boolean Implements IColumn.Equals
		If ReferenceEquals(Nothing, col) Then Return False
		If ReferenceEquals(Me, col) Then Return True
		Return col.Name = Me.Name
	End Function

	Public Overloads Function Equals(col As String) As Boolean Implements IColumn.Equals
		Return col = Me.Name
	End Function

	''' <summary>
	''' A String argument is compared with Name. Any other object must be a TableColumn, otherwise
	''' the result is False.
	''' </summary>
	Public Overrides Function Equals(obj As Object) As Boolean Implements IColumn.Equals
		If TypeOf obj Is String Then
			Return Me.Equals(CStr(obj))
		Else
			Dim c = TryCast(obj, TableColumn)
			Return c.IsNotNull() AndAlso Me.Equals(c)
		End If
	End Function
End Class

Public Class TableColumnCollection
	Inherits Generic.List(Of TableColumn)
	Implements IEnumerable(Of IColumn)

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal columns As IEnumerable(Of TableColumn))
		MyBase.New(columns)
	End Sub

	''' <summary>
	''' Sorts the list in place by DefaultOrder through TableColumnComparer. List.Sort is not
	''' stable, so columns with equal DefaultOrder may change their relative order.
	''' </summary>
	Public Shadows Sub SortBySeqNo()
		MyBase.Sort(New TableColumnComparer)
	End Sub

	''' <summary>
	''' Shadows the List enumerator so the collection can serve as IEnumerable(Of IColumn). The
	''' DirectCast makes the loop use the base List's enumerator instead of calling this method
	''' again.
	''' </summary>
	Public Shadows Iterator Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of IColumn) Implements Generic.IEnumerable(Of IColumn).GetEnumerator
		For Each column As IColumn In DirectCast(Me, Generic.List(Of TableColumn))
			Yield column
		Next
	End Function
End Class

Public Class ColumnInfoComparer
	Implements IComparer(Of ColumnInfo)

	Public Function Compare(x As ColumnInfo, y As ColumnInfo) As Integer Implements Generic.IComparer(Of ColumnInfo).Compare
		' Orders ColumnInfo objects by ascending SequenceNumber.
		Return x.SequenceNumber.CompareTo(y.SequenceNumber)
	End Function
End Class

Public Class TableColumnComparer
	Implements IComparer(Of TableColumn)

	Public Function Compare(x As TableColumn, y As TableColumn) As Integer Implements Generic.IComparer(Of TableColumn).Compare
		' Orders columns by ascending DefaultOrder, which SourceColumn copies from SequenceNumber.
		Return x.DefaultOrder.CompareTo(y.DefaultOrder)
	End Function
End Class
