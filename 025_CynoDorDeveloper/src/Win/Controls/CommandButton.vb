' Button that takes its image from the business layer and hands every click, with its control
' info, to BL.CommandButtonHandler.
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Fehler
Imports CynoDor.Win.Dialogs
Imports CynoDor.Win.Controls
Namespace Win.Controls


Partial Class CommandButton
    Inherits BaseButton


#Region "Constructor"

    Public Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)

        ' Any failure during setup is rethrown wrapped with this control's info.
        Try
            'dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()

            'fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            Button.StandardImage = PictureButton.PicIndex.None
            Button.Enabled = True


            Dim picIndex As Integer = BL.GetSpecialButtonPicIndex(ctlInfo)

            ' A negative index from GetSpecialButtonPicIndex means no image; any other value is
            ' cast to a PictureButton.PicIndex entry.
            If picIndex < 0 Then
                Button.StandardImage = PictureButton.PicIndex.None
            Else
                Button.StandardImage = DirectCast(picIndex, PictureButton.PicIndex)
            End If

        Catch ex As Exception
            Throw New DeveloperException(CtlInfo, ex)
        End Try
    End Sub

#End Region

#Region "Private Methods"

    Private Sub ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ButtonClicked
        Try
            ' Errors from the handler are shown to the user instead of leaving the click event.
            BL.CommandButtonHandler(CtlInfo)
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

#End Region

End Class
End Namespace
