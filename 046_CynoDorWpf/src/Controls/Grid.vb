Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Controls
	''' <summary>
	''' A Grid that handles the Rows and Columns properties as GridLengthCollection
	''' </summary>
	Public Class Grid
		Inherits System.Windows.Controls.Grid

		''' <summary>
		''' Each collection is kept as assigned and is the source from which the row or column
		''' definitions are rebuilt.
		''' </summary>
		Private _rows, _columns As GridLengthCollection

		''' <summary>
		''' Gets or sets the row definitions of the grid.
		''' </summary>
		Public Shadows Property Rows() As GridLengthCollection
			Get
				' This returns the last assigned collection; definitions added to RowDefinitions
				' directly do not show up here.
				Return Me._rows
			End Get
			Set(value As GridLengthCollection)
				Me._rows = value
				' The existing definitions are cleared first, so assigning Nothing leaves the grid
				' with no row definitions.
				Me.RowDefinitions.Clear()
				If Me._rows IsNot Nothing Then
					For Each length As GridLength In Me._rows
						Me.RowDefinitions.Add(New RowDefinition() With { _
							.Height = length _
						})
					Next
				End If
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column definitions of the grid.
		''' </summary>
		Public Shadows Property Columns() As GridLengthCollection
			Get
				Return Me._columns
			End Get
			Set(value As GridLengthCollection)
				Me._columns = value
				Me.ColumnDefinitions.Clear()
				If Me._columns IsNot Nothing Then
					For Each length As GridLength In Me._columns
						Me.ColumnDefinitions.Add(New ColumnDefinition() With { _
							.Width = length _
						})
					Next
				End If
			End Set
		End Property
	End Class

	''' <summary>
	''' Converter that allows setting a GridLengthCollection from a string, for example:
	''' "50,50,20%,*,10%,*"
	''' </summary>
	Public Class GridLengthCollectionConverter
		Inherits TypeConverter

		Public Overloads Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
			' Check for string, e.g. when deserializing from xaml
			If sourceType Is GetType(String) Then
				Return True
			End If

			' Number deserialization is reported as Int32, Double, etc. 
			' Currently, no other types are supported (compared to DoubleCollectionConverter) 
			Return MyBase.CanConvertFrom(context, sourceType)
		End Function

		Public Overloads Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
			If destinationType Is GetType(String) Then
				Return True
			End If

			Return MyBase.CanConvertTo(context, destinationType)
		End Function

		Public Overloads Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
			Dim stringValue = TryCast(value, String)
			If stringValue IsNot Nothing Then
				Return ParseString(stringValue, culture)
			End If

			Return MyBase.ConvertFrom(context, culture, value)
		End Function

		Public Overloads Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
			' Only GridLengthCollection values become strings here; anything else goes to the base
			' converter.
			If destinationType Is GetType(String) AndAlso TypeOf (value) Is GridLengthCollection Then
				Return ToString(DirectCast(value, GridLengthCollection), culture)
			End If

			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End Function

		''' <summary>
		''' Parts are joined with a bare comma, the same separator that ParseString splits on.
		''' </summary>
		Private Function ToString(value As GridLengthCollection, culture As Globalization.CultureInfo) As String
			Dim conv = New GridLengthConverter()

			Return String.Join(",", value.Select(Function(v) conv.ConvertToInvariantString(v)).ToArray())
		End Function

		Private Function ParseString(s As String, culture As Globalization.CultureInfo) As GridLengthCollection
			Dim conv = New GridLengthConverter()

			' Each part is trimmed before conversion, so "50, *" yields a 50-pixel length and a
			' one-star length.
			Dim lengths = s.Split(","c).[Select](Function(p) DirectCast(conv.ConvertFromInvariantString(p.Trim()), GridLength))

			Return New GridLengthCollection(lengths.ToArray())
		End Function
	End Class

	' Marker class for the TypeConverter

	''' <summary>
	''' Collection of grid lengths used in the Grid control Rows and Columns properties
	''' </summary>
	<TypeConverter(GetType(GridLengthCollectionConverter))>
	Public Class GridLengthCollection
		Inherits ReadOnlyCollection(Of GridLength)
		''' <summary>
		''' The collection is read-only, so rows or columns change only by assigning a new
		''' collection to the property.
		''' </summary>
		Public Sub New(lengths As IList(Of GridLength))
			MyBase.New(lengths)
		End Sub
	End Class
End Namespace
