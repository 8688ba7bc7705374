Namespace CynoDor.Tools

    Public Class ListTools

        ''' <summary>
        ''' Listet die Werte aus einer Liste, welche in der IndexListe vorhanden sind
        ''' </summary>
        ''' <param name="list">Liste mit Inhalten</param>
        ''' <param name="indexString">IndexListe als String</param>
        Public Shared Function GetStringItemsByIndexString(ByVal list As List(Of String), ByVal indexString As String) As List(Of String)
            Dim selectedList As New List(Of String)
            If Not String.IsNullOrEmpty(indexString) Then
                For Each strItemNumber As String In indexString.Split(","c)
                    Dim iItemNumber As Integer = Integer.Parse(strItemNumber)
                    If iItemNumber <= list.Count Then
                        Dim curItem As String = list(iItemNumber - 1)
                        selectedList.Add(curItem)
                    End If
                Next
            End If
            Return selectedList
        End Function

        ''' <summary>
        ''' Erstellt eine IndexListe (Zeichenkette) aus den übereinstimmenden Objekten eines Grundbestands und einer Auswahlliste
        ''' </summary>
        ''' <param name="completeList">Alle werte + Indexbezogen als Basisliste</param>
        ''' <param name="selectedList">Alle zu Indizierende Werte</param>
        Public Shared Function GetIndexStringByItemList(ByVal completeList As List(Of String), ByVal selectedList As List(Of String)) As String
            Dim indexString As New Text.StringBuilder
            For Each item As String In selectedList
                Dim itemNumber As Integer = completeList.IndexOf(item)
                If itemNumber <> -1 Then
                    If indexString.Length > 0 Then indexString.Append(",")
                    indexString.Append(itemNumber + 1)
                End If
            Next
            Return indexString.ToString
        End Function

    End Class

End Namespace
