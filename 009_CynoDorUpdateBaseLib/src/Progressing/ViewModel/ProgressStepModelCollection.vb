Imports System.Collections.ObjectModel

Namespace Progressing.ViewModel

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Collection holding the different steps to be handled by the step Progressing window
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class ProgressStepModelCollection

        Inherits ObservableCollection(Of ProgressStepModel)

    End Class

End Namespace
