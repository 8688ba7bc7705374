' Code-behind for the waiting window. It pairs the base closing logic with a WaitingWindowModel
' and keeps the title in the cntTitle label's content rather than in the view model.
Imports CynoDor.Wpf.Progressing.Model
Imports CynoDor.Wpf.Progressing.Viewmodel
Imports System.Windows.Controls

Namespace Progressing.UI
Public Class WaitingWindow
    Inherits ProgressingWindowBase

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu. 
    End Sub

    Public Property WaitingTitle As String
        Get
            Return cntTitle.Content.ToString
        End Get
        Set(ByVal value As String)
            cntTitle.Content = value
        End Set
    End Property

    Protected Overrides Function CreateViewModel() As ProgressingWindowModelBase
        Return New WaitingWindowModel
    End Function
End Class
End Namespace
