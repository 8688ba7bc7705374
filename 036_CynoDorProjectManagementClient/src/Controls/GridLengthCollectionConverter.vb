' Converts between comma-separated strings such as "Auto, 2*, 100" and GridLengthCollection, a
' read-only list of GridLength values. Each item is parsed and formatted by WPF's
' GridLengthConverter in the invariant culture, ignoring the culture argument. The attribute on
' GridLengthCollection registers this converter, so XAML attribute text and TypeDescriptor lookups
' reach ConvertFrom and ConvertTo.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls
    Public Class GridLengthCollectionConverter
        Inherits TypeConverter

        ' Overrides the CanConvertFrom method of TypeConverter.  
        ' The ITypeDescriptorContext interface provides the context for the  
        ' conversion. Typically, this interface is used at design time to   
        ' provide information about the design-time container.  
        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            If (sourceType Is GetType(String)) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function

        ' Overrides the CanConvertTo method of TypeConverter.  
        Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            If (destinationType Is GetType(String)) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        ' Overrides the ConvertFrom method of TypeConverter.  
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            Dim s As String = TryCast(value, String)
            If (s IsNot Nothing) Then
                Return ParseString(s, culture)
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        ' Overrides the ConvertTo method of TypeConverter.  
        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            ' Both tests must hold; any other value or target goes to the base class.
            If (destinationType Is GetType(String) AndAlso TypeOf value Is GridLengthCollection) Then
                Return ToString(CType(value, GridLengthCollection), culture)
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        ''' <summary>
        ''' Overloads adds this signature beside Object.ToString instead of hiding it.
        ''' </summary>
        Private Overloads Function ToString(ByVal value As GridLengthCollection, ByVal culture As CultureInfo) As String
            Dim converter As GridLengthConverter = New GridLengthConverter()
            ' For Auto, star 2 and pixel 100 this yields "Auto,2*,100".
            Return String.Join(",", value.Select(Function(v) converter.ConvertToInvariantString(v)).ToArray())
        End Function

        Private Function ParseString(ByVal s As String, ByVal culture As CultureInfo) As GridLengthCollection
            Dim converter As GridLengthConverter = New GridLengthConverter()
            ' Pieces are split on commas and trimmed, so "Auto, 2*, 100" gives Auto, Star 2 and
            ' Pixel 100. Because commas separate items, a value like "1,5*" becomes two entries;
            ' decimals must use a point.
            Dim collection As IEnumerable(Of GridLength) = s.Split(","c).Select(Function(p) CType(converter.ConvertFromInvariantString(p.Trim()), GridLength))
            ' The Select is lazy, so ToArray is where each piece is actually parsed and any parse
            ' error is thrown.
            Return New GridLengthCollection(collection.ToArray())
        End Function
    End Class


    <TypeConverter(GetType(GridLengthCollectionConverter))>
    Public Class GridLengthCollection
        Inherits ReadOnlyCollection(Of GridLength)

        ''' <summary>
        ''' The base class wraps the given list; ParseString passes a fresh array that nothing else
        ''' holds.
        ''' </summary>
        Public Sub New(ByVal lengths As IList(Of GridLength))
            MyBase.New(lengths)
        End Sub
    End Class
End Namespace
