' Converts between a column name string and a Column object for WPF bindings. The string is
' wrapped on the way to the target, and the name is read back on the way to the source. Null on
' either side gives null.
Imports System.Globalization
Imports System.Windows.Data
Imports CynoDor.Project.ManagementData

Namespace Converter
  Public Class ColumnConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

      Dim result As Object = Nothing

      If value IsNot Nothing Then
        result = New Column(CStr(value))
      End If

      Return result
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

      Dim result As Object = Nothing

      If value IsNot Nothing Then

        ' TryCast gives Nothing for a value that is not a Column, so ConvertBack then returns
        ' Nothing instead of throwing.
        Dim selectedColumn As Column = TryCast(value, Column)

        If selectedColumn.IsNotNull Then
          result = selectedColumn.Name
        End If

      End If
      Return result
    End Function

  End Class


End Namespace
