''' <summary>
''' Builds a list entry from a split string: the first element is the key and the second, when
''' present, is the display text; otherwise the key is shown.
''' </summary>
Public Class OdbcClientVersionItem

   Public Property KeyValue As String
   Public Property DisplayValue As String

   Public Sub New(itemSplitted As String())
      KeyValue = itemSplitted(0)
      DisplayValue = KeyValue
      If itemSplitted.Length > 1 Then
         DisplayValue = itemSplitted(1)
      End If
   End Sub
End Class
