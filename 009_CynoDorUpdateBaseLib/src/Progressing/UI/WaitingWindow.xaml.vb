' Code-behind for a waiting window: it overrides CreateViewModel to hand back a
' WaitingWindowModel, and exposes the title as a string stored in the cntTitle control's content.
Imports System.Windows
Imports CynoDor.UpdateBaseLib.Progressing.Model
Imports CynoDor.UpdateBaseLib.Progressing.ViewModel

Namespace Progressing.UI
Public Class WaitingWindow
  Inherits ProgressingWindowBase

#Region "Constructor"

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

#End Region

#Region "Properties"

  Public Property WaitingTitle() As String
    Get
      ' Calls ToString on the content, so this getter throws if no title was ever set.
      Return cntTitle.Content.ToString
    End Get
    Set(ByVal value As String)
      cntTitle.Content = value
    End Set
  End Property

#End Region

#Region "Methods: Create"

  ''' <summary>
  ''' A new model is created on each call.
  ''' </summary>
  Protected Overrides Function CreateViewModel() As ProgressingWindowModelBase
    Return New WaitingWindowModel
  End Function

#End Region

End Class
End Namespace
