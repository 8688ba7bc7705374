' Modal dialog that accepts OK only once one of two radio buttons is checked and otherwise shows
' an info message and stays open. Cancel always closes with a Cancel result. The SchachtoderKanal
' property returns a string field set at construction, whatever radio button is checked.
Namespace Dialogs
Public Class SchachtOderApDLG
    Dim _test As String = "test"

    Private Sub OKButtonClick(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Neither button checked: DialogResult is left unset, so the dialog stays open after the
        ' message.
        If RadioAnschlusspunkt.Checked = False And RadioSchacht.Checked = False Then
            Win.Dialogs.MessageBox.ShowInfo(Resources.Resources.DLG_0254)
        Else
            ' The caller reading ShowDialog's return value sees OK only on this path.
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub CancelButtonClick(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Friend ReadOnly Property SchachtoderKanal As String
        Get
            Return _test
        End Get
    End Property

    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioAnschlusspunkt.CheckedChanged

    End Sub

    Private Sub Label1Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub SchachtOderApDLG_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub TableLayoutPanel1_Paint(sender As Object, e As PaintEventArgs) Handles TableLayoutPanel1.Paint

    End Sub
End Class
End Namespace
