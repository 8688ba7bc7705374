Imports System.Collections.ObjectModel

Namespace Progressing.ViewModel

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' ProgressLevelModelCollection represents a collection of progress level items.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class ProgressLevelModelCollection

        Inherits ObservableCollection(Of ProgressLevelModel)

    End Class

End Namespace
