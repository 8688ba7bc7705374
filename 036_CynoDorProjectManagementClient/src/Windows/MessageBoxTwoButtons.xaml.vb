' Two-button message dialog whose view model comes from the DataContext created in XAML. The
' constructors fill the message, the optional image path and both button captions. They then
' subscribe to CloseForm so that the view model can close the window. After closing, the caller
' reads MessageBoxTwoButtonsResult, which returns None if reading the view model throws.
Namespace Windows

Public Class MessageBoxTwoButtons
  Public Sub New(ByVal title As String, message As String, button1Text As String, button2Text As String)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

    ViewModel = CType(DataContext, ViewModel.MessageBoxTwoButtonsVm)
    Me.Title = title
    ViewModel.Message = message
    ViewModel.Command1Text = button1Text
    ViewModel.Command2Text = button2Text
    ' Without this subscription a raised CloseForm would leave the window open.
    AddHandler ViewModel.CloseForm, AddressOf FormClose
  End Sub

  Public Sub New(ByVal title As String, imgPath As String, message As String, button1Text As String, button2Text As String)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

    ViewModel = CType(DataContext, ViewModel.MessageBoxTwoButtonsVm)
    Me.Title = title
    ViewModel.Message = message
    ViewModel.ImgPath = imgPath
    ViewModel.Command1Text = button1Text
    ViewModel.Command2Text = button2Text
    AddHandler ViewModel.CloseForm, AddressOf FormClose
  End Sub

  Private Property ViewModel As ViewModel.MessageBoxTwoButtonsVm

  Private Sub FormClose()
    Try
      Close()
    Catch ex As Exception

    End Try
  End Sub

  Public ReadOnly Property MessageBoxTwoButtonsResult() As ViewModel.MessageBoxTwoButtonsVm.MessageBoxTwoButtonsResultEnum
    Get
      Try
        Return ViewModel.MessageBoxTwoButtonsResult
      Catch ex As Exception
        Return Client.Windows.ViewModel.MessageBoxTwoButtonsVm.MessageBoxTwoButtonsResultEnum.None
      End Try
    End Get
  End Property
End Class
End Namespace
