' Bindable state for one entry in the step window's list. A step is waiting, working, or ended
' either successfully or faultily. The ended setters always clear IsWorking, and the IsWorking
' setter also announces IsWaitingForExecution, so the derived flag refreshes after every state
' change.
Imports System.Collections.ObjectModel
Imports CynoDor.Wpf.ViewModel

Namespace Progressing.Viewmodel
Public Class ProgressStepModel
    Inherits ViewModelBase

    Public Sub New(ByVal desc As String)
        ' Writes the field directly, so construction raises no PropertyChanged.
        _Description = desc
    End Sub

    Private _Description As String
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
            RaisePropertyChanged("Description")
        End Set
    End Property

    Private _IsFaultilyEnded As Boolean = False
    Public Property IsFaultilyEnded As Boolean
        Get
            Return _IsFaultilyEnded
        End Get
        Set(ByVal value As Boolean)
            _IsFaultilyEnded = value
            RaisePropertyChanged("IsFaultilyEnded")
            IsWorking = False
        End Set
    End Property

    Private _IsSuccessfullyEnded As Boolean = False
    Public Property IsSuccessfullyEnded As Boolean
        Get
            Return _IsSuccessfullyEnded
        End Get
        Set(ByVal value As Boolean)
            _IsSuccessfullyEnded = value
            RaisePropertyChanged("IsSuccessfullyEnded")
            IsWorking = False
        End Set
    End Property

    Private _IsWorking As Boolean
    Public Property IsWorking As Boolean
        Get
            Return _IsWorking
        End Get
        Set(ByVal value As Boolean)
            _IsWorking = value
            RaisePropertyChanged("IsWorking")
            RaisePropertyChanged("IsWaitingForExecution")
        End Set
    End Property

    ''' <summary>
    ''' Trace: a new step is waiting because all flags are False. Setting IsWorking = True makes
    ''' this False. Setting IsSuccessfullyEnded = True clears IsWorking, but this stays False
    ''' because the step has ended.
    ''' </summary>
    Public ReadOnly Property IsWaitingForExecution As Boolean
        Get
            Return Not IsWorking AndAlso Not IsFaultilyEnded AndAlso Not IsSuccessfullyEnded
        End Get
    End Property

End Class

Public Class ProgressStepModelCollection
    Inherits ObservableCollection(Of ProgressStepModel)
End Class

End Namespace
