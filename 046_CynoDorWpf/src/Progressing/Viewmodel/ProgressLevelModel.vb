' Bindable state for one progress bar in the multi-bar window: description, maximum, current
' value, value style and visibility. Each setter stores the value and raises PropertyChanged for
' its own name, even when the value is unchanged. The collection type exposes a list of levels as
' an ObservableCollection, so added or removed bars also reach the view.
Imports System.Collections.ObjectModel
Imports CynoDor.Wpf.ViewModel

Namespace Progressing.Viewmodel
Public Class ProgressLevelModelCollection
    Inherits ObservableCollection(Of ProgressLevelModel)
End Class

Public Class ProgressLevelModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Value starts at 0 and IsVisible at False. For example, New(100, "Copy") yields a level at 0
    ''' of 100 that reports itself as not visible until IsVisible is set.
    ''' </summary>
    Public Sub New(ByVal maxValue As Integer, ByVal description As String)
        Me.Description = description
        Maximum = maxValue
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

    Private _MaxValue As Integer
    Public Property Maximum As Integer
        Get
            Return _MaxValue
        End Get
        Set(ByVal value As Integer)
            _MaxValue = value
            RaisePropertyChanged("Maximum")
        End Set
    End Property

    Private _Value As Integer
    Public Property Value As Integer
        Get
            Return _Value
        End Get
        Set(ByVal value As Integer)
            _Value = value
            RaisePropertyChanged("Value")
        End Set
    End Property

    Private _ValueStyle As ProgressValueStyle
    Public Property ValueStyle As ProgressValueStyle
        Get
            Return _ValueStyle
        End Get
        Set(ByVal value As ProgressValueStyle)
            _ValueStyle = value
            RaisePropertyChanged("ValueStyle")
        End Set
    End Property

    Private _IsVisible As Boolean
    Public Property IsVisible As Boolean
        Get
            Return _IsVisible
        End Get
        Set(ByVal value As Boolean)
            _IsVisible = value
            RaisePropertyChanged("IsVisible")
        End Set
    End Property

End Class


End Namespace
