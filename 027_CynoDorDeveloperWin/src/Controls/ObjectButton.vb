' A button that, when clicked, refreshes the buffer object through BL and, if that object's table
' is writable and the user confirms, deletes it. Its enabled state follows BL and is recomputed
' after each click and in InitializeData, which also reapplies the caption from the control info.
Imports CynoDor.Win.Controls

Namespace Controls
Friend Class ObjectButton
    Inherits BaseButton
    Implements IDeveloperDataControl

#Region "Constructors"

    Sub New(ctrlInfo As GcfControlInfo, karteiBL As KarteiBL)
        MyBase.New(ctrlInfo, karteiBL)

        Try
            InitializeComponent()

            'CustomButton
            Dim picIndex As Int32 = BL.GetSpecialButtonPicIndex(ctrlInfo)
            ' A negative index from BL means no special picture; any other value is cast directly
            ' to PicIndex.
            If picIndex < 0 Then
                Button.StandardImage = PictureButton.PicIndex.NotSet
            Else
                Button.StandardImage = CType(picIndex, PictureButton.PicIndex)
            End If
            Button.Appearance.TextHAlign = Infragistics.Win.HAlign.Left

        Catch ex As Exception
            Throw New Fehler.DeveloperException(CtlInfo, ex)
        End Try
    End Sub

#End Region
#Region "IDeveloperDataControl"

    Public Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        Try
            ButtonState()
            Button.Text = CtlInfo.Text1

            ' Every Time just set the Text because sometimes it needs to change
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub ObjectButtonClick(sender As Object, e As System.EventArgs) Handles Me.ButtonClicked
        Try
            'Puffert5objekt alle Eigenschaften in DLG_Konfiguration aktualisieren
            BL.UpdatePufferObject()
            ' Because of AndAlso, the user is asked to confirm only when the buffer object's table
            ' is writable.
            If Not BL.PuffertObjectTabelIsReadonly AndAlso CynoDor.Win.Dialogs.MessageBox.ShowYesNo(CynoDor.Resources.Resources.DLG_0400) = DialogResult.Yes Then
                BL.DeletePufferobject()
            End If
            ' The enabled state is recomputed after every click, whether or not anything was
            ' deleted.
            ButtonState()
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Private Sub ButtonState()
        ' A read-only BL always disables the button; otherwise BL decides whether it is enabled.
        If BL.IsReadOnly Then
            Button.Enabled = False
            Exit Sub
        End If
        Button.Enabled = BL.GetObjectButtonEnabled
    End Sub

#End Region

    Public Sub ResetData() Implements IDeveloperDataControl.ResetData
        ' Nothing to do
    End Sub

End Class
End Namespace
