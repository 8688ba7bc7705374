' Lets the user pick one row from the grid grd1, closing the dialog with OK and exposing that
' row's index through SelectedIndex. Double-click, the Enter, Return or Space keys and the Show
' button all lead to ShowVideo, which stores the active row's index and closes the form. MouseUp
' records whether the pointer was over a row, so a double-click on headers or empty space does
' nothing. Every attempt to edit a cell is cancelled.
Imports CynoDor.Developer.Win
Imports CynoDor.Win.Controls
Imports Infragistics.Win.UltraWinGrid 

Namespace Global.CynoDor.Developer.PlugIn.Kanal

    Friend Class DVDStarterDLG

        Private mMouseOverRow As Boolean
        ''' <summary>
        ''' Stays -1 if the dialog closes before ShowVideo finds an active row, so callers should
        ''' check DialogResult before using SelectedIndex.
        ''' </summary>
        Private mSelectedIndex As Int32 = -1

        Friend Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub


        Friend ReadOnly Property SelectedIndex() As Int32
            Get
                Return mSelectedIndex
            End Get
        End Property

        ''' <summary>
        ''' Leaves edit mode and cancels the edit, so the grid works as a read-only list.
        ''' </summary>
        Private Sub grd1_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles grd1.BeforeEnterEditMode
            Try
                grd1.PerformAction(UltraGridAction.ExitEditMode)
                e.Cancel = True
            Catch ex As Exception
                CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

        Private Sub grd1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grd1.MouseUp
            Try
                mMouseOverRow = False
                ' Finds the UI element under the mouse-up point. GetContext then returns the row
                ' that owns it, or Nothing for headers, scrollbars or blank space.
                Dim RowUIElem As Infragistics.Win.UIElement = grd1.DisplayLayout.UIElement.ElementFromPoint(New System.Drawing.Point(e.X, e.Y))
                If (RowUIElem Is Nothing) Then Exit Sub
                Dim row As UltraGridRow = CType(RowUIElem.GetContext(GetType(UltraGridRow)), UltraGridRow)
                If (Not (row) Is Nothing) Then
                    mMouseOverRow = True
                End If
            Catch ex As Exception
                CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

        Private Sub grd1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd1.DoubleClick
            Try
                ' Depends on MouseUp having set the flag for the clicks that made this
                ' double-click.
                If mMouseOverRow Then
                    ShowVideo()
                End If
            Catch ex As Exception
                CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

        Private Sub grd1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grd1.KeyUp
            Try
                ' Keyboard selection uses the active row, not the mouse position.
                If e.KeyCode = System.Windows.Forms.Keys.Enter OrElse e.KeyCode = System.Windows.Forms.Keys.Return OrElse e.KeyCode = System.Windows.Forms.Keys.Space Then
                    ShowVideo()
                End If
            Catch ex As Exception
                CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

        Private Sub btnShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShow.Click
            Try
                ShowVideo()
            Catch ex As Exception
                CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

        Private Sub ShowVideo()
            Try
                ' With no active row, nothing happens and the dialog stays open.
                If Not grd1.ActiveRow Is Nothing Then
                    ' Index is the row's zero-based position in its rows collection, so the third
                    ' row gives 2.
                    mSelectedIndex = grd1.ActiveRow.Index
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    Close()
                End If
            Catch ex As Exception
                CynoDor.ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

    End Class

End Namespace
