Imports System.ComponentModel

Namespace Controls
''' <summary>
'''Belibiges DateiEnde-User-Control
''' </summary>
Partial Public Class BaseGridEditUC

    Event ButtonOkClick()
    Event ButtonDeleteClick()
    Event ButtonNewClick()
    Event KeyDownPressed(ByVal e As System.Windows.Forms.KeyEventArgs)
    Event Close()

    ''' <summary>
    ''' löst ButtonOkClick Event aus, wenn Button angklickt wurde
    ''' </summary>
    Private Sub BtnOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Exceptions from the host's handlers are caught and shown here, so a failing handler does
        ' not escape the click.
        Try
            RaiseEvent ButtonOkClick()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Löst Abbrechen Event aus, wenn Abbrechen angklickt wurde
    ''' </summary>
    Private Sub BtnCancelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' Cancel is reported as Close, not as a click event.
            RaiseEvent Close()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' löst ButtonNewClick Event aus, wenn Button angklickt wurde
    ''' </summary>
    Private Sub BtnNewClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Try
            RaiseEvent ButtonNewClick()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' löst ButtonDeleteClick Event aus, wenn Button angklickt wurde
    ''' </summary>
    Private Sub BtnDeleteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Try
            RaiseEvent ButtonDeleteClick()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub


    ''' <summary>
    ''' löst KeyDownPressed Event aus, wenn eine Taste gedrückt wurde
    ''' </summary>
    Private Sub BaseGridEditDLGKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Only key presses that arrive while this control itself has focus land here; keys
            ' typed into the grid or buttons go to those controls.
            RaiseEvent KeyDownPressed(e)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' wenn beim Löschen vom Grid ein Eintrag von der DB aus genullt wird, muß die Eigenschaft auf "False" gesetzt sein
    ''' </summary>
    Private Shared Sub GrdPfadeBeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles grd1.BeforeRowsDeleted
        Try
            ' Turns off the grid's own confirmation prompt, so selected rows are deleted without
            ' asking.
            e.DisplayPromptMsg = False

        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' trimmt einen evtl. vorangestellten Blank (Leerstelle)
    ''' </summary>
    Private Sub GrdPfadeBeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles grd1.BeforeEnterEditMode

        ' Trim removes leading and trailing blanks; the value is written only when trimming
        ' changes the text.
        If grd1.ActiveCell.Text <> grd1.ActiveCell.Text.Trim Then
            grd1.ActiveCell.Value = grd1.ActiveCell.Text.Trim
        End If

    End Sub

    ''' <summary>lies aus der grid ein Wert und wandle ihn ein string um, wenn keine DB-NULL.</summary>
    Public Function GetCellValue(ByVal gridRow As Infragistics.Win.UltraWinGrid.UltraGridRow, ByVal cellName As String) As String

        ' DBNull gives an empty string; any other value uses its ToString form.
        If (Not IsDBNull(gridRow.Cells(cellName).Value)) Then
            Return gridRow.Cells(cellName).Value.ToString()
        End If

        Return ""
    End Function

    ''' <summary>Setze die Zelle in den EditMode.</summary>
    Public Sub SetCellInEditMode(ByVal cell As Infragistics.Win.UltraWinGrid.UltraGridCell)

        If (Not (cell Is Nothing)) Then

            'ActiveCell setzen.
            grd1.ActiveCell = cell

            ' Enters edit mode only when the grid allows editing this cell; otherwise the cell
            ' just stays active.
            If (grd1.ActiveCell.CanEnterEditMode() = True) Then
                ' Editiermodus einräumen
                grd1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode)
            End If
        End If
    End Sub

End Class
End Namespace
