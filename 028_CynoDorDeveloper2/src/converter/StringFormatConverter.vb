Imports System.Globalization
Imports System.Windows.Data

Namespace converter
    ''' <summary>
    ''' https://stackoverflow.com/questions/1173336/in-xaml-whats-the-difference-between-string-format-and-stringformat
    ''' StringFormatConverter is a singleton class and can be used like this:
    ''' StringFormatConverter.Instance.Convert( ... )
    ''' </summary>
    Public NotInheritable Class StringFormatConverter
        Implements IValueConverter

        ''' <summary>
        ''' Single shared instance, created when the type is first initialised.
        ''' </summary>
        Private Shared ReadOnly _instance As New StringFormatConverter()

        Public Shared ReadOnly Property Instance As StringFormatConverter
            Get
                Return _instance
            End Get
        End Property

#Region "IValueConverter Member"

        ''' <summary>
        ''' The parameter must be a composite format string whose {0} takes the value. For example,
        ''' 3.5 with "{0:N2}" under en-US gives "3.50".
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Can be extended with a switch-case based on parameter and targetType:

            ' Return value converted in a way that you like

            Return String.Format(culture, DirectCast(parameter, String), value)
        End Function

        ''' <summary>
        ''' One-way only, so a two-way binding that writes back throws.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

#End Region
    End Class
End Namespace
