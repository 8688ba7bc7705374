' Moves the tree selection to the next node that ItemStartsWithFunction accepts for a given letter
' or key, and by default scans only visible items.
Imports System.Windows.Input

Namespace ViewModel
Public Class TreeViewLetterSearchNavigator(Of TNode As ITreeViewNode)
    Inherits TreeviewSearchNavigatorBase(Of TNode)

    Public Sub New()
        MyBase.Strategy = ScanStrategy.ScanOnlyVisibleItems
    End Sub

    Public Property ItemStartsWithFunction As TreeViewItemCheckerHandler

#Region "Find next using single letter"

    Public Overridable Sub FindByLetter(key As Key)
        ' A key's enum name is used as its letter, for example Key.A gives "A"; four OEM keys are
        ' mapped to German letters.
        Dim letter As String = key.ToString
        Select Case key
            Case Key.Oem7
                letter = "ä"
            Case Key.Oem1
                letter = "ü"
            Case Key.Oem3
                letter = "ö"
            Case Key.Oem4
                letter = "ß"
        End Select
        FindByLetter(letter)
    End Sub

    Public Overridable Sub FindByLetter(letter As String)
        FindNext(letter, ItemStartsWithFunction)
    End Sub

#End Region

End Class
End Namespace
