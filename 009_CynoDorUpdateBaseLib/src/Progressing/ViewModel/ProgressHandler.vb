' Routes requests to show and close progress windows through shared events, so code running a
' worker never references a window type. A caller invokes a Show or Close method, which raises the
' matching event with its arguments unchanged. Whichever component subscribes creates or closes
' the window. With no subscriber, each call does nothing. The events are Shared, so a handler
' stays attached until it is removed explicitly.
Imports CynoDor.UpdateBaseLib.Progressing.Model

Namespace Progressing.ViewModel
Public Class ProgressHandler

#Region "BaseEvents"

  Public Shared Event ProgressWindowClosed()
  ''' <summary>
  ''' Raised once a progress window has closed, letting the code that opened it continue.
  ''' </summary>
  Public Shared Sub WindowClosed()

    RaiseEvent ProgressWindowClosed()

  End Sub

#End Region

#Region "TitledWaitingWindow"

  Public Shared Event DoShowTitledWaitingWindow(ByVal worker As ProgressingWorkerBase, ByVal title As String, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean)
  ''' <summary>
  ''' The worker travels with the request so that the window's model can subscribe to its progress
  ''' reports.
  ''' </summary>
  Public Shared Sub ShowTitledWaitingWindow(ByVal worker As ProgressingWorkerBase, ByVal title As String, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean)

    RaiseEvent DoShowTitledWaitingWindow(worker, title, confirmClosing, allowCancel)

  End Sub

  Public Shared Event DoCloseTitledWaitingWindow()
  Public Shared Sub CloseTitledWaitingWindow()

    RaiseEvent DoCloseTitledWaitingWindow()

  End Sub

#End Region

#Region "StepWindow"

  Public Shared Event DoShowStepWindow(ByVal worker As ProgressingWorkerBase, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean)
  Public Shared Sub ShowStepWindow(ByVal worker As ProgressingWorkerBase, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean)

    RaiseEvent DoShowStepWindow(worker, confirmClosing, allowCancel)

  End Sub

  Public Shared Event DoCloseStepWindow()
  Public Shared Sub CloseStepWindow()

    RaiseEvent DoCloseStepWindow()

  End Sub

#End Region

#Region "ProgressBarWindow"

  Public Shared Event DoShowBarWindow(ByVal worker As ProgressingWorkerBase, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean, ByVal maxNumberOfBars As Integer, ByVal style As ProgressValueStyle)
  ''' <summary>
  ''' The bar count and value style are passed through without any check; the range they need is up
  ''' to the handler.
  ''' </summary>
  Public Shared Sub ShowBarWindow(ByVal worker As ProgressingWorkerBase, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean, ByVal maxNumberOfBars As Integer, ByVal style As ProgressValueStyle)

    RaiseEvent DoShowBarWindow(worker, confirmClosing, allowCancel, maxNumberOfBars, style)

  End Sub

  Public Shared Event DoCloseBarWindow()
  Public Shared Sub CloseBarWindow()

    RaiseEvent DoCloseBarWindow()

  End Sub

#End Region

End Class
End Namespace
