' Lets the user split a list of strings between two list boxes: lstRest holds the entries still
' available and lstWahl holds the chosen ones. The constructor fills both boxes and leaves out of
' the available side anything already chosen. Double-clicks and the two buttons move the selected
' entries across through SwapListValues. The OK button copies the contents of lstWahl into
' ChosenValues, which the caller reads once the dialog is closed.
Imports Infragistics.Shared

Namespace Dialogs
  Public Class ListChooser
    Inherits CynoDor.Win.Dialogs.BaseDLG
    Private mChosenValues As New List(Of String)


    Public Sub New(ByVal listItemsGes As List(Of String), ByVal listSelectedElements As List(Of String), Optional title As String = Nothing, Optional titleAllElements As String = Nothing, Optional titleSelectedElements As String = Nothing)

      ' Dieser Aufruf ist für den Designer erforderlich.
      InitializeComponent()

      ' Füge Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
      InitListBoxes(listItemsGes, listSelectedElements)

      ' The dialog result starts as Abort and stays that way unless another control sets a
      ' different result.
      Me.DialogResult = Windows.Forms.DialogResult.Abort
      If title IsNot Nothing Then Me.Text = title
      If titleAllElements IsNot Nothing Then lblAllElements.Text = titleAllElements
      If titleSelectedElements IsNot Nothing Then lblSelectetElements.Text = titleSelectedElements
    End Sub

    ''' <summary>
    ''' Removes one occurrence of each comparison entry from removeList in place, so the list passed
    ''' in is itself changed. For example, ["a","b","a"] compared with ["a"] becomes ["b","a"].
    ''' </summary>
    Private Function RemoveRedundantsValues(ByVal removeList As List(Of String), ByVal vglList As List(Of String)) As List(Of String)
      If removeList Is Nothing Then Return Nothing
      If vglList Is Nothing Then Return removeList

      Dim index As Integer
      For Each s As String In vglList
        index = removeList.IndexOf(s)
        If index > -1 Then
          removeList.RemoveAt(index)
        End If

      Next
      Return removeList
    End Function
    Private Sub InitListBoxes(ByVal allItems As List(Of String), ByVal selectedItems As List(Of String))

      ' Wahlelemente filtern
      Dim diffList As List(Of String) = RemoveRedundantsValues(allItems, selectedItems)

      lstRest.Items.Clear()
      lstWahl.Items.Clear()
      If diffList IsNot Nothing Then
        For Each s As String In diffList
          lstRest.Items.Add(s)
        Next
      End If
      If selectedItems IsNot Nothing Then
        For Each s As String In selectedItems
          lstWahl.Items.Add(s)
        Next
      End If

    End Sub

    Public ReadOnly Property ChosenValues As List(Of String)
      Get
        ' Guards against a cleared field so callers always receive a list.
        If mChosenValues Is Nothing Then mChosenValues = New List(Of String)
        Return mChosenValues
      End Get
    End Property

    ''' <summary>
    ''' Moves the selected entries of sourceListe to the end of zielListe, then reselects the same
    ''' positions in the source so the user can keep moving entries one after another.
    ''' </summary>
    Private Sub SwapListValues(ByRef sourceListe As ListBox, ByRef zielListe As ListBox)
      Dim changedList As New List(Of String)
      Dim indexList As New List(Of Integer)
      Dim lastIndex As Integer
      Dim si = sourceListe.SelectedIndices

      ' Indices are copied first because removing items changes SelectedIndices while it is being
      ' read.
      For Each indexSelectedItem As Integer In sourceListe.SelectedIndices
        indexList.Add(indexSelectedItem)
      Next
      For Each ListIndex As Integer In indexList
        changedList.Add(sourceListe.Items(ListIndex).ToString)
      Next
      ' The selection is cleared before removing items so nothing stays selected at a stale
      ' position.
      sourceListe.SelectedItems.Clear()
      For Each item As String In changedList
        ' Items.Remove deletes the first item equal to the text, which is the selected one as long
        ' as the entries are unique.
        sourceListe.Items.Remove(item)
        zielListe.Items.Add(item)
      Next

      ' Neu selektieren
      lastIndex = sourceListe.Items.Count - 1

      ' Positions past the new end are skipped. For example, with a,b,c,d and b selected, b moves
      ' across, then index 1 is reselected and now points to c.
      For Each newSelectIndex As Integer In indexList
        If newSelectIndex <= lastIndex Then
          sourceListe.SetSelected(newSelectIndex, True)
        End If

      Next
    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
      ' The list is rebuilt from scratch so repeated OK clicks do not add duplicates.
      Me.ChosenValues.Clear()

      For Each itm As String In lstWahl.Items
        ChosenValues.Add(itm)

      Next
    End Sub

    ''' <summary>
    ''' Double-clicks and the buttons share SwapListValues, and the order of the arguments sets the
    ''' direction of the move.
    ''' </summary>
    Private Sub lstRest_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstRest.MouseDoubleClick
      SwapListValues(Me.lstRest, Me.lstWahl)
    End Sub

    Private Sub lstwahl_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstWahl.MouseDoubleClick
      SwapListValues(Me.lstWahl, Me.lstRest)
    End Sub

    Private Sub btnInAuswahl_Click(sender As System.Object, e As System.EventArgs) Handles btnInAuswahl.Click
      SwapListValues(Me.lstRest, Me.lstWahl)
    End Sub

    Private Sub btnausWahl_Click(sender As System.Object, e As System.EventArgs) Handles btnAusWahl.Click
      SwapListValues(Me.lstWahl, Me.lstRest)
    End Sub

  End Class
End Namespace
