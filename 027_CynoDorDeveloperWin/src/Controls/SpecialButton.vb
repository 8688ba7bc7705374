' Adds a button, configured by CtlInfo, whose picture, caption and enabled state come from the
' business layer. Its clicks are passed to BL.SpecialButtonHandler, and any error there is shown
' to the user, not thrown.
Imports CynoDor.Developer.Win.Controls.BaseButton
Imports CynoDor.Win.Controls.PictureButton
Imports CynoDor.ApplicationInfoDev

Namespace Controls

    Friend Class SpecialButton
        Inherits BaseButton
        Implements IDeveloperDataControl

        Public Sub New()
            ' Call required by the Windows Form Designer.
            InitializeComponent()
        End Sub

#Region " ctor "

        Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
            MyBase.New(ctlInfo, karteiBL)

            Try
                'Initialisierungen der Control-Eigenschaften aus Table
                Dim index As Integer = BL.GetSpecialButtonPicIndex(ctlInfo)

                ' The button is moved up and left by one pixel and grown by two in each direction,
                ' so its one-pixel edge lies outside the control's visible area.
                With Me.Button
                    'Standardbreite / -hoehe des Buttons mit denen des Bildes in Einklang bringen
                    .Left = -1
                    .Top = -1
                    .Width += 2
                    .Height += 2

                    ' A negative index means no standard picture, so the text keeps its default
                    ' alignment; with a picture, the text is aligned left.
                    If (index >= 0) Then
                        .StandardImage = CType(index, CynoDor.Win.Controls.PictureButton.PicIndex)

                        .Appearance.TextHAlign = Infragistics.Win.HAlign.Left
                    End If
                End With

            Catch ex As Exception
                Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
            End Try
        End Sub

#End Region

#Region " Control-Behavior "

        Private Sub ButtonClick(sender As Object, e As System.EventArgs) Handles Me.ButtonClicked
            Try
                BL.SpecialButtonHandler(Me.CtlInfo)

            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

#End Region

#Region " IDeveloperDataControl "

        Friend Sub InitializeData()
            ' Enabled state and caption are read again each time data is initialized. ResetData
            ' only clears the caption and leaves Enabled unchanged.
            Button.Enabled = BL.GetSpecialButtonEnabled(CtlInfo)
            Button.Text = BL.GetSpecialButtonCaption(CtlInfo)
        End Sub

        Private Sub IDeveloperDataControl_InitializeData() Implements IDeveloperDataControl.InitializeData
            InitializeData()
        End Sub

        Friend Sub ResetData()
            Button.Text = ""
        End Sub

        Private Sub IDeveloperDataControl_ResetData() Implements IDeveloperDataControl.ResetData
            ResetData()
        End Sub

#End Region

    End Class

End Namespace
