' Fixes the icon and button set for each common kind of message box and sends every call through
' the Show overloads to the standard Windows Forms MessageBox. Unless a caption is passed in, the
' caption is the application's Trademark assembly attribute. The return value is whichever button
' the user pressed.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Namespace Dialogs
  ''' <summary>
  ''' Meldungsboxen
  ''' </summary>
  Public Class MessageBox

    Public Shared Function ShowInfo(ByVal msg As String) As DialogResult
      Return Show(msg, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxButtons.OK)
    End Function
    Public Shared Function ShowWarning(ByVal msg As String) As DialogResult
      Return Show(msg, System.Windows.Forms.MessageBoxIcon.Warning, System.Windows.Forms.MessageBoxButtons.OK)
    End Function
    Public Shared Function ShowError(ByVal msg As String) As DialogResult
      Return Show(msg, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxButtons.OK)
    End Function
    Public Shared Function ShowYesNo(ByVal msg As String) As DialogResult
      Return Show(msg, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxButtons.YesNo)
    End Function

    ''' <summary>
    ''' Same as the one-argument form, but with a caption chosen by the caller instead of the
    ''' default.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal msg As String, ByVal caption As String) As DialogResult
      Return Show(msg, caption, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxButtons.YesNo)
    End Function

    Public Shared Function ShowYesNoCancel(ByVal msg As String) As DialogResult
      Return Show(msg, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxButtons.YesNoCancel)
    End Function

    Public Shared Function ShowRetry(ByVal msg As String) As DialogResult
      Return Show(msg, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxButtons.RetryCancel)
    End Function

    Public Shared Function Show(ByVal msg As String, ByVal icon As MessageBoxIcon, ByVal buttons As MessageBoxButtons) As DialogResult
      ' The application's Trademark attribute is used as the caption; if it is empty, the box has
      ' an empty caption.
      Return Show(msg, My.Application.Info.Trademark, icon, buttons)
    End Function
    Public Shared Function Show(ByVal msg As String, ByVal caption As String, ByVal icon As MessageBoxIcon, ByVal buttons As MessageBoxButtons) As DialogResult
      ' The framework call takes the buttons before the icon, which is the reverse of this
      ' wrapper's parameter order.
      Return System.Windows.Forms.MessageBox.Show(msg, caption, buttons, icon)
    End Function
  End Class


End Namespace
