' A button that asks BL.DialogButtonHandler for a KarteiBL and opens a modal KarteiDlg on it, or
' shows an info message when none comes back. The constructor sets the image and left text
' alignment. After the click, cleanup in the Finally block releases the selection and disposes the
' dialog.
Imports CynoDor.Win.Dialogs
Imports CynoDor.[Shared].[Error]
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Win.Controls
Imports CynoDor.Fehler

Namespace Win.Controls
Partial Friend Class DialogButton
    Inherits BaseButton

    ''' <summary>
    ''' Parameterless constructor used by the designer; the other constructor does not call
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)

        Try
            button.StandardImage = PictureButton.PicIndex.PicAdlgkarteien
            button.Appearance.TextHAlign = Infragistics.Win.HAlign.Left

        Catch ex As Exception
            Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
        End Try

    End Sub

    Private Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ButtonClicked
        Dim disKarteiBL As KarteiBL = Nothing
        Dim subDlg As Dialogs.KarteiDlg = Nothing
        Dim selectionName As String = ""

        Try
            ' selectionName starts empty and is later handed to CleanSelection.
            disKarteiBL = Me.BL.DialogButtonHandler(Me.CtlInfo, selectionName)
            If (disKarteiBL Is Nothing) Then
                CynoDor.Win.Dialogs.MessageBox.ShowInfo(CynoDor.Resources.Resources.ERR_0076)
                Return
            End If


            '--- Öffnen des Dialogs als Modal ---
            subDlg = New Dialogs.KarteiDlg(disKarteiBL)
            subDlg.InitDlg()
            subDlg.ShowDialog()
            ' The selection is cleaned in the Finally block, also when an exception occurs.

        Catch ex As InfoException
            ' Info and warning exceptions are shown as they are, while any other error is wrapped
            ' with the control info.
            Globals.Info.Message.Show(ex)
        Catch ex As WarningException
            Globals.Info.Message.Show(ex)
        Catch ex As Exception
            Globals.Info.Message.Show(New Fehler.DeveloperException(CtlInfo, ex))
        Finally
            ' The selection is only cleaned when a business object was returned, so the early
            ' Return skips it.
            If disKarteiBL IsNot Nothing Then
                BL.CleanSelection(selectionName)
            End If
            disKarteiBL = Nothing
            If Not subDlg Is Nothing Then
                subDlg.Dispose()
                subDlg = Nothing
            End If
        End Try

    End Sub

End Class
End Namespace
