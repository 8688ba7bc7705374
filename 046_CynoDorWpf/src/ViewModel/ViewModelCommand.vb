' Adapts two delegates over one view model to ICommand. CanExecute and Execute pass the stored
' view model to the delegates and ignore the command parameter. Every PropertyChanged of that view
' model is forwarded as CanExecuteChanged, so bound controls query CanExecute again after any
' property change.
Imports System.ComponentModel
Imports System.Windows.Input

Namespace ViewModel
Public Class ViewModelCommand(Of T As System.ComponentModel.INotifyPropertyChanged)
    Implements ICommand

    Private CanExecuteFunc As Func(Of T, Boolean)
    Private ExecuteFunc As Action(Of T)
    Private ViewModel As T

    Public Sub New(ByVal valViewmodel As T, ByVal valCanExecuteFunc As Func(Of T, Boolean), ByVal valExecuteFunc As Action(Of T))
        ViewModel = valViewmodel
        CanExecuteFunc = valCanExecuteFunc
        ExecuteFunc = valExecuteFunc

        AddHandler ViewModel.PropertyChanged, AddressOf OnViewModelPropertyChanged
    End Sub

    Private Sub OnViewModelPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        RaiseEvent CanExecuteChanged(Me, New EventArgs())
    End Sub

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        Return CanExecuteFunc(ViewModel)
    End Function

    ''' <summary>
    ''' Lets callers force a new CanExecute query when the result depends on state that raises no
    ''' PropertyChanged.
    ''' </summary>
    Public Sub Invalidate()
        RaiseEvent CanExecuteChanged(Me, New EventArgs())
    End Sub

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        ExecuteFunc(ViewModel)
    End Sub
End Class
End Namespace
