Imports System.Windows.Input
Imports CynoDor.SharedUI.Commands

Namespace Windows.ViewModel
''' <summary>
''' A message with two answer buttons; the button pressed is the result and closes the window.
''' </summary>
Public Class MessageBoxTwoButtonsVm
    Inherits CynoDor.SharedUI.ViewModel.ViewModelBase

    Public Enum MessageBoxTwoButtonsResultEnum
        None
        Button1
        Button2
    End Enum

    Public Event CloseForm()

    Public Property Message As String
    Public Property ImgPath As String
    Public Property Command1Text As String
    Public Property Command2Text As String
    Public Property MessageBoxTwoButtonsResult As MessageBoxTwoButtonsResultEnum = MessageBoxTwoButtonsResultEnum.None

    Private _command1 As ICommand
    Public ReadOnly Property Command1 As ICommand
        Get
            If _command1.IsNull Then _command1 = New ViewModelCommand(Of MessageBoxTwoButtonsVm)(Me, Function() True, Sub() Answer(MessageBoxTwoButtonsResultEnum.Button1))
            Return _command1
        End Get
    End Property

    Private _command2 As ICommand
    Public ReadOnly Property Command2 As ICommand
        Get
            If _command2.IsNull Then _command2 = New ViewModelCommand(Of MessageBoxTwoButtonsVm)(Me, Function() True, Sub() Answer(MessageBoxTwoButtonsResultEnum.Button2))
            Return _command2
        End Get
    End Property

    Private Sub Answer(result As MessageBoxTwoButtonsResultEnum)
        MessageBoxTwoButtonsResult = result
        RaiseEvent CloseForm()
    End Sub
End Class
End Namespace
