Imports CynoDor.Wpf.Progressing.Model
Imports CynoDor.Wpf.Progressing.Viewmodel
Imports System.Windows.Controls

Namespace Progressing.UI
Public Class StepWindow
    Inherits ProgressingWindowBase

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu. 
    End Sub

    Protected Overrides Function CreateViewModel() As ProgressingWindowModelBase
        Return New StepWindowModel
    End Function

    ''' <summary>
    ''' Clears any selection so the checklist stays display-only; the second SelectionChanged call
    ''' changes nothing.
    ''' </summary>
    Private Sub StepList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles StepList.SelectionChanged
        StepList.SelectedIndex = -1
    End Sub
End Class
End Namespace
