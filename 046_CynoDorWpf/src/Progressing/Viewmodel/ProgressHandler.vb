' Static relay between code that wants a progress window and code that shows one. Each Show or
' Close method only raises a matching Shared event carrying its arguments, so the caller never
' references a window type. Whoever subscribes decides how to display the worker; with no
' subscriber the calls do nothing. Each dialog kind (titled waiting, step, multi-bar) has its own
' show and close pair, and WindowClosed reports back in the other direction.
Imports CynoDor.Wpf.Progressing.Model

Namespace Progressing.Viewmodel
Public Class ProgressHandler

#Region "Window closed"
    ''' <summary>
    ''' Shared events keep their subscribers for the application's lifetime unless the handlers are
    ''' removed explicitly.
    ''' </summary>
    Public Shared Event ProgressWindowClosed()
    Public Shared Sub WindowClosed()
        RaiseEvent ProgressWindowClosed()
    End Sub
#End Region

#Region "Waiting dialog"
    Public Shared Event DoShowTitledWaitingWindow(ByVal worker As ProgressingWorkerBase, ByVal title As String, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean)
    Public Shared Event DoCloseTitledWaitingWindow()


    Public Shared Sub ShowTitledWaitingWindow(ByVal worker As ProgressingWorkerBase, ByVal title As String, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean)
        RaiseEvent DoShowTitledWaitingWindow(worker, title, confirmClosing, allowCancel)
    End Sub

    Public Shared Sub CloseTitledWaitingWindow()
        RaiseEvent DoCloseTitledWaitingWindow()
    End Sub
#End Region

#Region "Step dialog"
    Public Shared Event DoShowStepWindow(ByVal worker As ProgressingWorkerBase, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean)
    Public Shared Event DoCloseStepWindow()


    Public Shared Sub ShowStepWindow(ByVal worker As ProgressingWorkerBase, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean)
        RaiseEvent DoShowStepWindow(worker, confirmClosing, allowCancel)
    End Sub

    Public Shared Sub CloseStepWindow()
        RaiseEvent DoCloseStepWindow()
    End Sub
#End Region

#Region "Multi-Bar dialog"
    ''' <summary>
    ''' Only this dialog carries a bar count and a value style, matching ProgressBarWindow's
    ''' MaxNumberOfBars and ValueStyle.
    ''' </summary>
    Public Shared Event DoShowBarWindow(ByVal worker As ProgressingWorkerBase, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean, ByVal maxNumberOfBars As Integer, style As ProgressValueStyle)
    Public Shared Event DoCloseBarWindow()

    Public Shared Sub ShowBarWindow(ByVal worker As ProgressingWorkerBase, ByVal confirmClosing As Boolean, ByVal allowCancel As Boolean, maxNumberOfBars As Integer, style As ProgressValueStyle)
        RaiseEvent DoShowBarWindow(worker, confirmClosing, allowCancel, maxNumberOfBars, style)
    End Sub

    Public Shared Sub CloseBarWindow()
        RaiseEvent DoCloseBarWindow()
    End Sub

#End Region


End Class
End Namespace
