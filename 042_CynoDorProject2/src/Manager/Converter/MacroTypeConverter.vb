' Turns a MacroTypeEnum value into its enum name for display in WPF bindings, and offers no
' conversion in the other direction.
Imports System.Globalization
Imports System.Windows.Data
Imports CynoDor.Project.ManagementData

Namespace Manager.Converter
    Public Class MacroTypeConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

            Dim encryptstatus = CType(value, MacroTypeEnum)

            Return encryptstatus.ToString()

        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Converting text back to a macro type is not supported, so any binding that uses this
            ' converter must be one-way.
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
