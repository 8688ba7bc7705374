Imports System.Windows.Data
Imports System.Globalization

Namespace Converter

    ''' <summary>
    ''' Each bound control passes one enum member name as ConverterParameter. The control reads True
    ''' when the bound value has that name.
    ''' </summary>
    Public Class EnumMatchToBooleanConverter
        Implements IValueConverter

        ''' <summary>
        ''' Checks to see if the value matches the enum tag name passed in the parameter 
        ''' </summary>
        ''' <param name="value">The current value of the bound property</param>
        ''' <param name="targetType">The type of the bound property</param>
        ''' <param name="parameter">The enum name to check against</param>
        ''' <param name="culture">The culture info currently in use</param>
        ''' <returns>True if the enum name matches the current value, false otherwise</returns>
        Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If value Is Nothing OrElse parameter Is Nothing Then
                Return False
            Else
                Dim value_string As String = value.ToString()
                Dim parameter_string As String = parameter.ToString()

                ' The member name from ToString is compared as text ignoring case, e.g. value Red
                ' and parameter "red" match.
                Return value_string.Equals(parameter_string, StringComparison.CurrentCultureIgnoreCase)
            End If
        End Function

        ''' <summary>
        ''' Used in two-way bindings to convert back the name of the enum tag to its enum member
        ''' </summary>
        ''' <param name="value">value passed by the target - ignored</param>
        ''' <param name="targetType">target type of the conversion, has to be of type Enum</param>
        ''' <param name="parameter">enum name to convert back to enum member</param>
        ''' <param name="culture">culture info used in conversion</param>
        ''' <returns>enum member</returns>
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            If value Is Nothing OrElse parameter Is Nothing Then
                Return Nothing
            Else
                ' Only True produces a member; False returns Binding.DoNothing, so only the control switched
                ' on writes a member back.
                Dim useValue As Boolean = CType(value, Boolean)
                Dim parameter_string As String = parameter.ToString()

                If useValue Then
                    ' Enum.Parse with this overload is case-sensitive, unlike Convert. The
                    ' parameter must match the member's exact spelling, or Parse throws.
                    Return [Enum].Parse(targetType, parameter_string)
                Else
                    Return Binding.DoNothing
                End If
            End If
        End Function
    End Class

End Namespace
