' Code-behind for the multi-bar progress window. It gets a ProgressBarWindowModel through the base
' class's factory hook and exposes that model's bar settings as window properties, so callers can
' configure the window without touching the view model.
Imports System.Windows.Threading
Imports CynoDor.Wpf.Progressing.Model
Imports CynoDor.Wpf.Progressing.Viewmodel
Imports System.Windows.Controls
Imports System.Windows

Namespace Progressing.UI
Public Class ProgressBarWindow
    Inherits ProgressingWindowBase

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu. 
    End Sub

    ''' <summary>
    ''' Casts the base view model and relies on CreateViewModel below returning a
    ''' ProgressBarWindowModel. Any other model type would make the cast throw.
    ''' </summary>
    Public Property ValueStyle As ProgressValueStyle
        Get
            Return CType(ViewModel, ProgressBarWindowModel).ValueStyle
        End Get
        Set(ByVal value As ProgressValueStyle)
            CType(ViewModel, ProgressBarWindowModel).ValueStyle = value
        End Set
    End Property

    Public Property MaxNumberOfBars As Integer
        Get
            Return CType(ViewModel, ProgressBarWindowModel).MaxNumberOfBars
        End Get
        Set(ByVal value As Integer)
            CType(ViewModel, ProgressBarWindowModel).MaxNumberOfBars = value
        End Set
    End Property

    Protected Overrides Function CreateViewModel() As ProgressingWindowModelBase
        Return New ProgressBarWindowModel
    End Function

    ''' <summary>
    ''' Resetting the selection keeps the level list display-only, so no bar stays highlighted after
    ''' a click.
    ''' </summary>
    Private Sub LevelList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles LevelList.SelectionChanged
        LevelList.SelectedIndex = -1
    End Sub
End Class
End Namespace
