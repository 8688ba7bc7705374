' Backs a progress window that lists task lines by key, collects error entries and shows two
' progress bars, one for the current step and one overall. Every public update method can be
' called from a worker thread: it only queues work on the stored Dispatcher at Background
' priority, and the matching private Invoke function changes the collections or properties on that
' dispatcher's thread. Task lines are added by UpdateStatus and later changed in place by key
' through UpdateStatusFinished or ReportError. The cancel command only raises the Cancel event for
' the owner to act on.
Imports System.Collections.ObjectModel
Imports CynoDor.Wpf.ViewModel
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading

Namespace ViewModel
Public Class StatusWindowVM
    Inherits ViewModel.ViewModelBase

#Region "Content Area"

    ''' <summary>
    ''' All queued updates run on the thread of this dispatcher, so it is expected to be the one
    ''' that owns the window bound to this object. The command is created before the progress values
    ''' are zeroed, so its PropertyChanged subscription already sees these assignments.
    ''' </summary>
    Public Sub New(dispatcher As System.Windows.Threading.Dispatcher)
        Me.Dispatcher = dispatcher

        ' CanExecute always returns True; executing only raises Cancel, and stopping any running
        ' work is left to whoever handles that event.
        Me._CancelCommand = New ViewModel.ViewModelCommand(Of StatusWindowVM)(Me, Function(vm) True,
                                           Sub(vm) ExecuteCancelCommand())


        ProgressbarValueCurrent = 0
        ProgressbarMaximumCurrent = 0
        ProgressbarValueAll = 0
        ProgressbarMaximumAll = 0
    End Sub

    Private Sub ExecuteCancelCommand()
        RaiseEvent Cancel()
    End Sub
#End Region

#Region "Interface"
    Public Event Cancel()

    ''' <summary>
    ''' No Icon is set, so ImageSource stays unset; the first read through a binding yields
    ''' loading.png and sets AnimateImage back to True despite the False given here.
    ''' </summary>
    Public Sub UpdateStatus(key As String, description As String)
        AddStatusItem(New StatusItem() With {
        .Key = key,
        .Description = description,
        .AnimateImage = False
                      })
    End Sub

    ''' <summary>
    ''' The error entry updates the task line with the same key, which must already exist, and is
    ''' then also appended to ErrorItems carrying the exception. Setting Icon to Error sets
    ''' ImageSource to error.png.
    ''' </summary>
    Public Sub ReportError(key As String, ex As Exception, friendlyMessage As String)
        AddErrorStatusItem(New StatusItem() With {
        .Key = key,
        .Description = friendlyMessage,
        .Exception = ex,
        .Icon = StatusItem.IconEnum.Error,
        .AnimateImage = False
        })
    End Sub

    ''' <summary>
    ''' The new item is only a carrier: its empty description and accept.png path are copied onto
    ''' the existing line with this key, which an earlier UpdateStatus must have added.
    ''' </summary>
    Public Sub UpdateStatusFinished(key As String)
        UpdateStatusItem(New StatusItem() With {
        .Key = key,
        .Description = "",
        .Icon = StatusItem.IconEnum.Accept,
        .AnimateImage = False
        })
    End Sub

    ''' <summary>
    ''' The value is boxed and applied later; operations queued at the same priority run in queue
    ''' order, so a maximum set before a value arrives in that order.
    ''' </summary>
    Public Sub UpdateProgressbarMaximumCurrent(value As Integer)
        Dispatcher.BeginInvoke(
            DispatcherPriority.Background,
            New DispatcherOperationCallback(Function(arg) UpdateProgressbarMaximumCurrentInvoke(arg)), value)
    End Sub

    Public Sub UpdateProgressbarValueCurrent(value As Integer)
        Dispatcher.BeginInvoke(
            DispatcherPriority.Background,
            New DispatcherOperationCallback(Function(arg) UpdateProgressbarValueCurrentInvoke(arg)), value)
    End Sub

    Public Sub UpdateProgressbarMaximumAll(value As Integer)
        Dispatcher.BeginInvoke(
            DispatcherPriority.Background,
            New DispatcherOperationCallback(Function(arg) UpdateProgressbarMaximumAllInvoke(arg)), value)
    End Sub

    Public Sub UpdateProgressbarValueAll(value As Integer)
        Dispatcher.BeginInvoke(
            DispatcherPriority.Background,
            New DispatcherOperationCallback(Function(arg) UpdateProgressbarValueAllInvoke(arg)), value)
    End Sub
#End Region

#Region "Intern"
    Private Sub AddStatusItem(item As StatusItem)
        Dispatcher.BeginInvoke(
        DispatcherPriority.Background,
        New DispatcherOperationCallback(Function(arg) AddStatusItemInvoke(arg)), item)
    End Sub

    ''' <summary>
    ''' Runs on the dispatcher thread: sets the base class StatusText to the description, then
    ''' appends the item, which raises CollectionChanged and moves the view's current item to the
    ''' new entry.
    ''' </summary>
    Private Function AddStatusItemInvoke(item As StatusItem) As Object
        SetStatusText(item.Description)
        TaskItems.Add(item)
        Return Nothing
    End Function

    Private Sub UpdateStatusItem(item As StatusItem)
        Dispatcher.BeginInvoke(
        DispatcherPriority.Background,
        New DispatcherOperationCallback(Function(arg) UpdateStatusItemInvoke(arg)), item)
    End Sub

    ''' <summary>
    ''' Only the first line with a matching key is changed, so duplicate keys leave later lines
    ''' untouched; with no match First throws InvalidOperationException on the dispatcher thread.
    ''' Only Description and ImageSource are copied, and the ImageSource setter recomputes
    ''' AnimateImage from the copied path.
    ''' </summary>
    Private Function UpdateStatusItemInvoke(item As StatusItem) As Object
        With TaskItems.Where(Function(i) i.Key = item.Key).Select(Function(i) i).First
            .Description = item.Description
            .ImageSource = item.ImageSource
        End With
        Return Nothing
    End Function

    Private Sub AddErrorStatusItem(item As StatusItem)
        Dispatcher.BeginInvoke(
        DispatcherPriority.Background,
        New DispatcherOperationCallback(Function(arg) AddErrorStatusItemInvoke(arg)), item)
    End Sub

    Private Function AddErrorStatusItemInvoke(item As StatusItem) As Object
        ' The task line is updated first, so a missing key throws before the error is recorded in
        ' ErrorItems.
        UpdateStatusItemInvoke(item)

        ErrorItems.Add(item)
        Return Nothing
    End Function

    Private Function UpdateProgressbarMaximumCurrentInvoke(value As Integer) As Object
        ProgressbarMaximumCurrent = value
        Return Nothing
    End Function

    Private Function UpdateProgressbarValueCurrentInvoke(value As Integer) As Object
        ProgressbarValueCurrent = value
        Return Nothing
    End Function

    Private Function UpdateProgressbarMaximumAllInvoke(value As Integer) As Object
        ProgressbarMaximumAll = value
        Return Nothing
    End Function

    Private Function UpdateProgressbarValueAllInvoke(value As Integer) As Object
        ProgressbarValueAll = value
        Return Nothing
    End Function


    ' Neue Einträge immer nach Hinten setzen
    Private Sub mTaskItems_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles mTaskItems.CollectionChanged
        ' mTaskItemsView is assigned in the TaskItems getter together with the collection that
        ' raises this event, so it is set whenever this runs; every change, removals included,
        ' moves the current item to the last entry.
        mTaskItemsView.MoveCurrentToLast()
    End Sub
    Private Sub mErrorItems_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles mErrorItems.CollectionChanged
        mErrorItemsView.MoveCurrentToLast()
    End Sub

#End Region

#Region "Properties"
    Public Property Dispatcher As System.Windows.Threading.Dispatcher

    ''' <summary>
    ''' Computed on each read from ErrorItems, which creates the collection on first access.
    ''' </summary>
    Public ReadOnly Property HasErrors As Boolean
        Get
            Return ErrorItems.Count > 0
        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return _CancelCommand
        End Get
    End Property
    Private _CancelCommand As ICommand


    ''' <summary>
    ''' Derived on every read: a value of 3 and a maximum of 10 give "3 / 10". It has no setter, so
    ''' both the value and maximum setters raise its name.
    ''' </summary>
    Public ReadOnly Property StatusTextCurrent As String
        Get
            Return String.Format("{0} / {1}", ProgressbarValueCurrent, ProgressbarMaximumCurrent)
        End Get
    End Property
    Public Property ProgressbarValueCurrent As Integer
        Get
            Return mProgressbarValueCurrent
        End Get
        Set(value As Integer)
            mProgressbarValueCurrent = value
            RaisePropertyChanged("StatusTextCurrent") ' Damit in der GUI sichtbar
            RaisePropertyChanged("ProgressbarValueCurrent")
        End Set
    End Property
    Private mProgressbarValueCurrent As Integer

    Public Property ProgressbarMaximumCurrent As Integer
        Get
            Return mProgressbarMaximumCurrent
        End Get
        Set(value As Integer)
            mProgressbarMaximumCurrent = value
            RaisePropertyChanged("StatusTextCurrent")
            RaisePropertyChanged("ProgressbarMaximumCurrent") ' Damit in der GUI sichtbar
        End Set
    End Property
    Private mProgressbarMaximumCurrent As Integer

    Public ReadOnly Property StatusTextAll As String
        Get
            Return String.Format("{0} / {1}", ProgressbarValueAll, ProgressbarMaximumAll)
        End Get
    End Property
    Public Property ProgressbarValueAll As Integer
        Get
            Return mProgressbarValueAll
        End Get
        Set(value As Integer)
            mProgressbarValueAll = value
            RaisePropertyChanged("StatusTextAll") ' Damit in der GUI sichtbar
            RaisePropertyChanged("ProgressbarValueAll") ' Damit in der GUI sichtbar
        End Set
    End Property
    Private mProgressbarValueAll As Integer

    Public Property ProgressbarMaximumAll As Integer
        Get
            Return mProgressbarMaximumAll
        End Get
        Set(value As Integer)
            mProgressbarMaximumAll = value
            RaisePropertyChanged("StatusTextAll")
            RaisePropertyChanged("ProgressbarMaximumAll") ' Damit in der GUI sichtbar
        End Set
    End Property
    Private mProgressbarMaximumAll As Integer

    Private WithEvents mTaskItems As ObservableCollection(Of StatusItem)
    Private WithEvents mTaskItemsView As CollectionView
    ''' <summary>
    ''' The collection and its default CollectionView are created together on first access;
    ''' assigning the WithEvents field hooks up the CollectionChanged handler.
    ''' </summary>
    Public ReadOnly Property TaskItems As ObservableCollection(Of StatusItem)
        Get
            If mTaskItems Is Nothing Then
                mTaskItems = New ObservableCollection(Of StatusItem)()
                mTaskItemsView = CollectionViewSource.GetDefaultView(mTaskItems)
            End If
            Return mTaskItems
        End Get
    End Property

    Private WithEvents mErrorItems As ObservableCollection(Of StatusItem)
    Private WithEvents mErrorItemsView As CollectionView
    Public ReadOnly Property ErrorItems As ObservableCollection(Of StatusItem)
        Get
            If mErrorItems Is Nothing Then
                mErrorItems = New ObservableCollection(Of StatusItem)()
                mErrorItemsView = CollectionViewSource.GetDefaultView(mErrorItems)
            End If
            Return mErrorItems
        End Get
    End Property

    ''' <summary>
    ''' Only stored and announced to bindings; nothing in this class reads or sets it.
    ''' </summary>
    Public Property ErrorTabSelected As Boolean
        Get
            Return mErrorTabSelected
        End Get
        Set(value As Boolean)
            mErrorTabSelected = value
            RaisePropertyChanged("ErrorTabSelected")
        End Set
    End Property
    Private mErrorTabSelected As Boolean
#End Region

End Class
End Namespace
