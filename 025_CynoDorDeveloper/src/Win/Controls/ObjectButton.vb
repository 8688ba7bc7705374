' Button whose image index comes from bl.GetSpecialButtonPicIndex. A click updates the puffer
' object, and if its table is not read-only, asks for confirmation before deleting it. The enabled
' state is recomputed on InitializeData and after every click. ResetData has nothing to clear.
Imports CynoDor.Win.Dialogs

Namespace Win.Controls
Friend Class ObjectButton
  Inherits BaseButton
  Implements IDeveloperDataControl

#Region "Init"

  Public Sub New(ctrlInfo As Project.ManagementData.Config.GcfControlInfo, karteiBL As KarteiBL)
    MyBase.New(ctrlInfo, karteiBL)
    Try
      InitializeComponent()
      Dim picIndex = bl.GetSpecialButtonPicIndex(ctrlInfo)
      ' Any negative index collapses to -1, so only non-negative indexes select an image.
      If picIndex < 0 Then
        Button.StandardImage = -1
      Else
        Button.StandardImage = picIndex
      End If
      Button.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
    Catch ex As Exception
      Throw New Fehler.DeveloperException(CtlInfo, ex)
    End Try
  End Sub
#End Region

#Region "Data"
  Public Sub InitializeData() Implements IDeveloperDataControl.InitializeData
    Try
      ButtonState()
      Button.Text = CtlInfo.Text1
    Catch ex As Exception
      Globals.Info.Message.Show(ex)
    End Try
  End Sub


  ''' <summary>
  ''' Enabled state is refreshed even when the user answers No. Exceptions are shown, not thrown.
  ''' </summary>
  Private Sub ObjectButtonClick(sender As Object, e As EventArgs) Handles MyBase.ButtonClicked
    Try
      bl.UpdatePufferObject()
      If Not bl.PuffertObjectTabelIsReadonly Then
        If MessageBox.ShowYesNo(CynoDor.Resources.Resources.DLG_0400) = DialogResult.Yes Then
          bl.DeletePufferobject()
        End If
      End If
      ButtonState()
    Catch ex As Exception
      Globals.Info.Message.Show(ex)
    End Try
  End Sub

  ''' <summary>
  ''' A read-only bl always disables the button, before GetObjectButtonEnabled is consulted.
  ''' </summary>
  Private Sub ButtonState()
    If bl.IsReadOnly Then
      Button.Enabled = False
      Exit Sub
    End If
    Button.Enabled = bl.GetObjectButtonEnabled()
  End Sub

  Public Sub ResetData() Implements IDeveloperDataControl.ResetData
  End Sub


#End Region

End Class
End Namespace
