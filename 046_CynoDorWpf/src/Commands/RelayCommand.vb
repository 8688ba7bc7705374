Imports System.Windows.Input

Namespace Commands
''' <summary>
''' Runs a parameterless action. The command parameter is ignored by both CanExecute and Execute.
''' </summary>
Public Class RelayCommand
    Implements ICommand

    Private ReadOnly _execute As Action
    Private ReadOnly _canExecute As Func(Of Boolean)

    Public Sub New(execute As Action)
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(execute As Action, canExecute As Func(Of Boolean))
        ' Rejecting Nothing here means Execute never has to check for a missing action.
        If execute Is Nothing Then Throw New ArgumentNullException(NameOf(execute))
        _execute = execute
        _canExecute = canExecute
    End Sub

    <DebuggerStepThrough()> _
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' Without a predicate the command is always enabled.
        Return _canExecute Is Nothing OrElse _canExecute.Invoke()
    End Function

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
            CommandManager.InvalidateRequerySuggested()
        End RaiseEvent
    End Event

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _execute.Invoke()
    End Sub
End Class

''' <summary>
''' The parameter is passed on only when its runtime type is exactly T. A subclass of T counts as no
''' match and gets the default of T, which is 0 for Integer and Nothing for classes.
''' </summary>
Public Class RelayCommand(Of T)
    Implements ICommand

    Private ReadOnly _execute As Action(Of T)
    Private ReadOnly _canExecute As Predicate(Of T)

    Public Sub New(execute As Action(Of T))
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(execute As Action(Of T), canExecute As Predicate(Of T))
        If execute Is Nothing Then Throw New ArgumentNullException(NameOf(execute))
        _execute = execute
        _canExecute = canExecute
    End Sub

    <DebuggerStepThrough()> _
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' Als er geen CanExecute aan deze methode ge-assigned werd (als dus de canExecute-parameter Nothing is), dan mag er sowieso
        ' uitgevoerd worden
        If _canExecute Is Nothing Then Return True

        ' Als het gegeven argument "parameter" van hetzelfde type is als T, dan wordt het doorgegeven aan de CanExecute
        If parameter IsNot Nothing AndAlso parameter.[GetType]() Is GetType(T) Then Return _canExecute.Invoke(DirectCast(parameter, T))

        ' Anders wordt de default waarde van T doorgegeven. De functie zal op basis van extra logica (gekeken naar de huidige tijd of object-state)
        ' bepalen of de uitvoering (de actie) gestart mag worden
        Return _canExecute.Invoke(Nothing)
    End Function

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
            CommandManager.InvalidateRequerySuggested()
        End RaiseEvent
    End Event

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        ' Als een actie is gekoppeld, dan ook uitvoeren
        ' De parameter wordt gecast naar het type dat gekoppeld is. Als er geen parameter is meegegeven, dan de default waarde (wat Nothing is in klassen)
        _execute.Invoke(If(parameter IsNot Nothing AndAlso parameter.[GetType]() Is GetType(T), DirectCast(parameter, T), Nothing))
    End Sub

    ''' <summary>
    ''' This overload is not part of ICommand, so WPF command sources call the Object overload
    ''' instead. It also does not consult CanExecute.
    ''' </summary>
    Public Sub Execute(parameter As T)
        ' Hier wordt de actie rechtstreeks uitgevoerd met een getypeerde parameter, zonder controle op het type.
        _execute.Invoke(parameter)
    End Sub
End Class
End Namespace
