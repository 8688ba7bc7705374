' Developer command button that takes its image index from the business layer and forwards every
' click to the business layer's command handler. Errors during construction are wrapped and
' rethrown, while errors during a click are shown to the user.
Imports CynoDor.ApplicationInfoDev
Imports CynoDor.Win.Controls

Namespace Controls
Friend Class CommandButton
    Inherits BaseButton

    Public Sub New(ByVal ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)

        Try
            InitializeComponent()

            ' Sonder-Control-Bild?
            Button.StandardImage = PictureButton.PicIndex.None
            Button.Enabled = True
            ' A negative index means no special image; any other value is cast directly to
            ' PicIndex.
            Dim index As Integer = Me.BL.GetSpecialButtonPicIndex(ctlInfo)
            If index < 0 Then
                Button.StandardImage = PictureButton.PicIndex.None
            Else
                Button.StandardImage = CType(index, PictureButton.PicIndex)
            End If
        Catch ex As System.Exception
            Throw (New Fehler.DeveloperException(CtlInfo, ex))
        End Try
    End Sub
    ''' <summary>
    ''' Tritt ein, wenn auf die Schaltfl&auml;che geklickt wird.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ButtonClicked
        Try
            ' Click errors are displayed and not rethrown, so the form stays open.
            Me.BL.CommandButtonHandler(CtlInfo)
        Catch ex As System.Exception
            Message.Show(ex)
        End Try
    End Sub

End Class
End Namespace
