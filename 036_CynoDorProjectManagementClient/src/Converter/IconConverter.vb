' Builds an image name or URI from a bound string, using "blank" when the value is empty. When the
' binding parameter holds a format string, the name is inserted at its {0} placeholder. Only the
' one-way conversion is supported.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converter
  Public Class IconConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

      Dim val As String = DirectCast(value, String)
      Dim uriFormat As String = DirectCast(parameter, String)
      Dim imageName As String

      If val.IsNotEmpty Then
        imageName = val
      Else
        imageName = "blank"
      End If

      If uriFormat.IsNotEmpty Then
        ' Example: parameter "Images/{0}.png" with value "save" yields "Images/save.png".
        imageName = String.Format(CStr(parameter), imageName)
      End If

      Return imageName
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

      Throw New NotImplementedException()
    End Function

  End Class

End Namespace
