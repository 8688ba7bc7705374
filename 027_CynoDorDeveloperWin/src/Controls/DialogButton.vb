Imports CynoDor.ApplicationInfoDev
Imports CynoDor.Win.Controls
Imports CynoDor.Win.Dialogs


Namespace Controls
''' <summary>
''' Klasse für das Developer-Schaltfläche-an-KA-Control. Bei einem Klick der
''' Schaltfläche wird der Datenausweis aufgerufen von der die Schaltfläche
''' abhängt.
''' </summary>
''' <remarks></remarks>
Friend Class DialogButton
    Inherits BaseButton

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Es wird das Image "betätige" als das Bild für die Schaltfl&auml;che festgelegt. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)
        Try
            ' Item8 is the fixed picture of every dialog button. Text is left-aligned beside it.
            Button.StandardImage = PictureButton.PicIndex.Item8
            Button.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
        Catch ex As System.Exception
            Throw (New Fehler.DeveloperException(CtlInfo, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Tritt bei einem Klick ein. <br/>
    ''' Es wird die Funktion zur Anzeige eines
    ''' Datenausweises aufgerufen.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ButtonClicked
        Dim kaBL As KarteiBL = Nothing
        Dim dlg As Dialogs.KarteiDlg = Nothing
        Dim error1 As String = ""
        Try
            ' Datenausweis aufrufen
            kaBL = BL.DialogButtonHandler(CtlInfo, error1)
            ' Nothing means no record form could be opened. A generic message is shown instead of
            ' error1.
            If kaBL Is Nothing Then
                MessageBox.ShowInfo(Resources.ERR_0076)
                Return
            End If

            dlg = New Dialogs.KarteiDlg(kaBL)
            dlg.InitDlg()
            ' ShowDialog blocks; the selection is cleaned in the Finally, also after an exception.
            dlg.ShowDialog()
        Catch ex As [Shared].[Error].InfoException
            ' Info and warning exceptions are shown as they are. Any other exception is wrapped
            ' with CtlInfo.
            Message.Show(ex)
        Catch ex As [Shared].[Error].WarningException
            Message.Show(ex)
        Catch ex As System.Exception
            Message.Show(New Fehler.DeveloperException(CtlInfo, ex))
        Finally
            ' The Finally disposes the dialog on every path, including the early return where dlg
            ' is still Nothing.
            If kaBL IsNot Nothing Then
                ' Pending selection aufr&auml;umen
                BL.CleanSelection(error1)
            End If
            kaBL = Nothing
            If dlg IsNot Nothing Then
                dlg.Dispose()
                dlg = Nothing
            End If
        End Try


    End Sub

End Class
End Namespace
