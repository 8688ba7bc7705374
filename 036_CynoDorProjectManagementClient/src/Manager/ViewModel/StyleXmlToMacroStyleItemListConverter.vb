' Converts between a style XML string and an editable list of macro style items for WPF binding.
' Convert reads every Table element into an item, and ConvertBack writes the list back as a
' MapStyle document.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Security
Imports System.Text
Imports System.Windows.Data
Imports System.Xml.Linq
Imports CynoDor.Project.Management.Client.Manager.ViewModel

Namespace Manager.ViewModel
  Public Class StyleXmlToMacroStyleItemListConverter
    Implements IValueConverter

#Region "IValueConverter Members"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      Dim res As ObservableCollection(Of ManagerMacroStyleControlVM.MacroStyleItem) = Nothing

      If value IsNot Nothing AndAlso CStr(value).IsNotEmpty() Then
        Try
          Dim root As XDocument = XDocument.Parse(value.ToString)

          Dim xTables As IEnumerable(Of XElement) = root.Descendants(XName.Get("Table"))
          ' Each Table element anywhere in the document becomes an item with its Name attribute
          ' and trimmed text. Unparsable XML is swallowed and yields Nothing, as does an empty
          ' value.
          res = New ObservableCollection(Of ManagerMacroStyleControlVM.MacroStyleItem)(xTables.[Select](Function(e) New ManagerMacroStyleControlVM.MacroStyleItem With {.Name = e.@Name, .Style = e.Value.Trim}).ToList())
        Catch ex As Exception

        End Try
      End If

      Return res
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Dim res As String = Nothing

      If value IsNot Nothing Then
        ' Any value that is not such a collection gives back Nothing.
        If TypeOf value Is ObservableCollection(Of ManagerMacroStyleControlVM.MacroStyleItem) Then
          Dim ms As ObservableCollection(Of ManagerMacroStyleControlVM.MacroStyleItem) = value

          Dim sb As StringBuilder = New StringBuilder
          sb.Append("<MapStyle>")

          Dim idx As Integer = 1
          For Each si As ManagerMacroStyleControlVM.MacroStyleItem In ms
            ' Sort numbers the tables 1, 2, 3 in list order. The name is escaped for the
            ' attribute, a null style becomes empty, and any "]]>" is split across two CDATA
            ' sections so the style text survives a round trip.
            sb.AppendFormat("{3}<Table Name=""{0}"" Sort=""{1}"">{3}<![CDATA[{2}]]>{3}</Table>", SecurityElement.Escape(si.Name), idx, If(si.Style, String.Empty).Replace("]]>", "]]]]><![CDATA[>"), Environment.NewLine)
            idx += 1
          Next

          sb.AppendFormat("{0}</MapStyle>", Environment.NewLine)
          res = sb.ToString
        End If
      End If

      Return res
    End Function

#End Region

  End Class
End Namespace
