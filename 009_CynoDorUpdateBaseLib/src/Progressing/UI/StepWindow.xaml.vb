' A window that lists the steps of a worker. Its view model is a StepWindowModel, created through
' CreateViewModel. Both step handlers use this window.
Imports System.Windows.Controls
Imports CynoDor.UpdateBaseLib.Progressing.ViewModel

Namespace Progressing.UI

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' StepWindow class
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class StepWindow

        Inherits ProgressingWindowBase

#Region "Constructor"

        Public Sub New()

            'Let windows initialize its components
            Me.InitializeComponent()

        End Sub

#End Region

#Region "Overrides"

        Protected Overrides Function CreateViewModel() As ProgressingWindowModelBase
            Return New StepWindowModel()
        End Function

#End Region

#Region "Events"

        Private Sub StepList_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles StepList.SelectionChanged
            ' Clearing the selection keeps the step list display-only. The SelectionChanged raised
            ' by this line finds no selection and changes nothing.
            Me.StepList.SelectedIndex = -1
        End Sub

#End Region

    End Class

End Namespace
