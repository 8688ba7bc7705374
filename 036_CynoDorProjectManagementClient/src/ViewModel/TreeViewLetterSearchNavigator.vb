Imports System.Windows.Input
Imports CynoDor.SharedUI.Contracts

Namespace ViewModel
  'Quicksearches TreeView items using the first character of the item label.
  Public Class TreeViewLetterSearchNavigator(Of TNode As ITreeViewNode)
    Inherits TreeviewSearchNavigatorBase(Of TNode)

    Public Sub New()
      'Must however also scan items below the current point
      Me.Strategy = ScanStrategy.ScanOnlyVisibleItems
    End Sub

    Public Property ItemStartsWithFunction As TreeViewItemCheckerHandler

    Public Overridable Sub FindByLetter(key As Key)
      ' Other keys use the enum name, e.g. Key.A gives "A" and Key.D1 gives "D1".
      Dim letter As String = key.ToString
      ' These codes match the umlaut and ß keys of a German keyboard layout.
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
      Me.FindByLetter(letter)
    End Sub

    Public Overridable Sub FindByLetter(letter As String)
      ' ItemStartsWithFunction must be set before searching.
      Me.FindNext(letter, Me.ItemStartsWithFunction)
    End Sub

  End Class
End Namespace
