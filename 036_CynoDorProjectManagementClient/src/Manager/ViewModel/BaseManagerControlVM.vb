' Base view-model for manager controls that lazily builds add, overwrite, delete, copy and refresh
' commands and routes each one to a method that subclasses implement or override. Each command can
' run only while its matching Can flag is true and the control is not read-only. Setting the
' read-only, count and loading properties raises change notifications through
' RaisePropertyChanged, which is inherited from BaseManagerVM.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls

Imports CynoDor.SharedUI.Commands

Namespace Manager.ViewModel
Public MustInherit Class BaseManagerControlVM
    Inherits BaseManagerVM

    ''' <summary>
    ''' Backing field for the flag that every command's can-execute predicate checks, so setting it
    ''' to true disables all five commands at once.
    ''' </summary>
    Private _isReadonlyControl As Boolean
    Private _count As Integer
    Private _isLoading As Boolean


    Public MustOverride Property CanAdd As Boolean

    Public MustOverride Property CanDelete As Boolean

    Public MustOverride Property CanCopy As Boolean

    ''' <summary>
    ''' Нажата клавиша добавления объекта
    ''' </summary>
    Protected MustOverride Sub AddItem()

    Protected MustOverride Sub DeleteCurrentItem()

    Protected MustOverride Sub Copy()

    Public MustOverride Sub Refresh()

    Public MustOverride Sub RefreshAsync()

    ''' <summary>
    ''' Признак того, что основной контрол доступен только для чтения 
    ''' </summary>
    Public Property IsReadonlyControl As Boolean
        Get
            Return _isReadonlyControl
        End Get
        Set(value As Boolean)
            _isReadonlyControl = value
            RaisePropertyChanged("IsReadonlyControl")
            ' Also notifies DetailsControlIsReadOnly, which is not declared here, so anything
            ' bound to that name re-reads it whenever the read-only flag changes.
            RaisePropertyChanged("DetailsControlIsReadOnly")
        End Set
    End Property

    Public Property Count As Integer
        Get
            Return _count
        End Get
        Set(value As Integer)
            _count = value
            RaisePropertyChanged("Count")
        End Set
    End Property

    Public Property IsLoading As Boolean
        Get
            Return _isLoading
        End Get
        Set(value As Boolean)
            _isLoading = value
            RaisePropertyChanged("IsLoading")
        End Set
    End Property


#Region "Commands"

    Private _addCommand As ICommand
    Public ReadOnly Property AddCommand As ICommand
        Get
            ' The command is built on first read and kept in the field, so later reads return the
            ' same instance. The four commands below follow the same pattern.
            If _addCommand.IsNull Then
                ' The predicate uses And rather than AndAlso, so both operands are always
                ' evaluated. For example, CanAdd = True with IsReadonlyControl = True gives True
                ' And False, which is False, and the command is disabled.
                _addCommand = New ViewModelCommand(Of BaseManagerControlVM)(Me,
                                                         Function(p2) CanAdd = True And IsReadonlyControl = False,
                                                         Sub(p3) ExecuteAddCommand)
            End If
            Return _addCommand
        End Get
    End Property

    Private _overwriteCommand As ICommand
    Public ReadOnly Property OverwriteCommand As ICommand
        Get
            If _overwriteCommand.IsNull Then
                ' CanOverwrite is an auto-property whose default is False, so this command stays
                ' disabled unless a subclass sets or overrides that flag.
                _overwriteCommand = New ViewModelCommand(Of BaseManagerControlVM)(Me,
                                                         Function(p2) CanOverwrite = True And IsReadonlyControl = False,
                                                         Sub(p3) ExecuteOverwriteCommand)
            End If
            Return _overwriteCommand
        End Get
    End Property

    Private _deleteCommand As ICommand
    Public ReadOnly Property DeleteCommand As ICommand
        Get
            If _deleteCommand.IsNull Then
                _deleteCommand = New ViewModelCommand(Of BaseManagerControlVM)(Me,
                                                         Function(p2) CanDelete = True And IsReadonlyControl = False,
                                                         Sub(p3) ExecuteDeleteCommand)
            End If
            Return _deleteCommand
        End Get
    End Property

    Private _copyCommand As ICommand
    Public ReadOnly Property CopyCommand As ICommand
        Get
            If _copyCommand.IsNull Then
                _copyCommand = New ViewModelCommand(Of BaseManagerControlVM)(Me,
                                                         Function(p2) CanCopy = True And IsReadonlyControl = False,
                                                         Sub(p3) ExecuteCopyCommand)
            End If
            Return _copyCommand
        End Get
    End Property

    Private _refreshCommand As ICommand
    Public ReadOnly Property RefreshCommand As ICommand
        Get
            If _refreshCommand.IsNull Then
                ' Refresh is blocked in read-only mode like the editing commands, and it depends
                ' on CanRefresh, which also defaults to False.
                _refreshCommand = New ViewModelCommand(Of BaseManagerControlVM)(Me,
                                                         Function(p2) CanRefresh = True And IsReadonlyControl = False,
                                                         Sub(p3) ExecuteRefreshCommand)
            End If
            Return _refreshCommand
        End Get
    End Property

#End Region

#Region "Методы выполнения команд"

    Protected Overridable Sub ExecuteAddCommand()
        AddItem()
    End Sub

    Protected Overridable Sub ExecuteOverwriteCommand()
        OverwriteItem()
    End Sub

    ''' <summary>
    ''' Unlike the other execute methods this one is Public, so outside code can call
    ''' DeleteCurrentItem directly without going through the command's predicate.
    ''' </summary>
    Public Sub ExecuteDeleteCommand()
        DeleteCurrentItem()
    End Sub

    Private Sub ExecuteCopyCommand()
        Copy()
    End Sub

    Private Sub ExecuteRefreshCommand()
        ' The refresh command calls RefreshAsync. The synchronous Refresh is never called from
        ' this class.
        RefreshAsync()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Признак того, что эелемент можно перезаписать
    ''' </summary>
    Public Overridable Property CanOverwrite As Boolean

    ''' <summary>
    ''' Признак того, что контрол можно обновить асинхронно или синхронно
    ''' </summary>
    Public Overridable Property CanRefresh As Boolean

    Public Overridable Property TopicID As Integer

    ''' <summary>
    ''' Директория справки
    ''' </summary>
    Public Overridable ReadOnly Property HelpDirectory() As String
        Get
            ' Read from ApplicationInfo.GetInfo on every access, not stored in this view-model.
            Return ApplicationInfo.GetInfo.HelpDirectory
        End Get
    End Property

    ''' <summary>
    ''' Версия приложения
    ''' </summary>
    Public Overridable ReadOnly Property AppVersion() As Integer
        Get
            ' Returns the help version from ApplicationInfo as an integer, even though the
            ' property is named AppVersion.
            Return ApplicationInfo.GetInfo.HelpVersion
        End Get
    End Property

    ''' <summary>
    ''' Defaults to Visible, so a subclass must override or assign it to hide the overwrite button.
    ''' </summary>
    Public Overridable Property OverwriteCommandVisible As Visibility = Visibility.Visible

#End Region

#Region "Overridable methods"

    ''' <summary>
    ''' The default does nothing, so running the overwrite command has no effect unless a subclass
    ''' overrides this method.
    ''' </summary>
    Protected Overridable Sub OverwriteItem()

    End Sub

#End Region

End Class
End Namespace
