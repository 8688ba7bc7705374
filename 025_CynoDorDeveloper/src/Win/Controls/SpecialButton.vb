' Button whose image, caption and enabled state come from the business layer and whose click is
' handed to BL.SpecialButtonHandler. The constructor lays out the button and picks a standard
' image, and InitializeData reads the enabled state and caption.
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Win.Controls
Imports CynoDor.Fehler

Namespace Win.Controls
    Friend Class SpecialButton
        Inherits BaseButton
        Implements IDeveloperDataControl

        Public Sub New()
            InitializeComponent()
        End Sub

#Region "Implements IDeveloperDataControl"
        Public Sub New(ByVal ctlInfo As GcfControlInfo,
                        ByVal karteiBL As KarteiBL)
            MyBase.New(ctlInfo, karteiBL)
            Try
                Dim index As Integer = BL.GetSpecialButtonPicIndex(ctlInfo)
                ' Moving the button to -1,-1 and growing it by 2 makes it overhang the control by
                ' one pixel on each side; a negative index leaves no standard image and the
                ' default text alignment.
                Button.Left = -1
                Button.Top = -1
                Button.Width += 2
                Button.Height += 2
                If index >= 0 Then
                    Me.Button.StandardImage = index
                    Me.Button.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
                End If

            Catch exp As Exception
                Throw New DeveloperException(Me.CtlInfo, exp)
            End Try
        End Sub

        Private Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs) _
            Handles Me.ButtonClicked
            Try
                BL.SpecialButtonHandler(Me.CtlInfo)
            Catch exp As Exception
                ' Errors from the handler are shown, not rethrown.
                Info.Message.Show(exp)
            End Try
        End Sub

        Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
            Me.Button.Enabled = BL.GetSpecialButtonEnabled(Me.CtlInfo)
            Me.Button.Text = BL.GetSpecialButtonCaption(Me.CtlInfo)
        End Sub

        Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
            Me.Button.Text = ""
        End Sub
#End Region

    End Class
End Namespace
