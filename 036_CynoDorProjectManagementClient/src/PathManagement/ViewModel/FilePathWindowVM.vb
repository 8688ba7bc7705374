' Drives the dialog for editing one file path. The form edits a copy built from the original's
' Source, and OK writes the saved copy back and raises CloseDialog(True). OK is enabled only when
' Name and NetworkPath have text and no validation errors are outstanding.
Imports CynoDor.Project.Management.Shared

Namespace PathManagement.ViewModel
  Public Class FilePathWindowVM
    Inherits SharedUi.ViewModel.ViewModelBase

    Public Event CloseDialog(dlgOk As Boolean)

    ''' <summary>
    ''' Count of validation errors currently reported. Each SetValidationError(True) adds one and
    ''' each SetValidationError(False) removes one, so calls must come in pairs; for example, True,
    ''' True, False leaves 1 and OK stays disabled.
    ''' </summary>
    Private Property ErrorCount As Integer = 0

    Private Property Original As FilePathVI

    Public Sub New(path As FilePathVI)
      Me.Original = path
      FilePath = New FilePathVI(path.Source)
      AddHandler FilePath.PropertyChanged, AddressOf FilePath_PropertyChanged
    End Sub

    Private _displayedPath As FilePathVI
    Public Property FilePath As FilePathVI
      Get
        Return _displayedPath
      End Get
      Set(value As FilePathVI)
        _displayedPath = value
      End Set
    End Property

    Private _okCommand As SharedUI.Commands.ViewModelCommand(Of FilePathWindowVM)
    Public ReadOnly Property OkCommand As System.Windows.Input.ICommand
      Get
        If _okCommand Is Nothing Then _okCommand = New SharedUI.Commands.ViewModelCommand(Of FilePathWindowVM)(Me, AddressOf CanOkExecute, AddressOf OkExecute)
        Return _okCommand
      End Get
    End Property

    Private Sub OkExecute(obj As Object)
      Try
        Me.Original.Source = FilePath.Save()
        RaiseEvent CloseDialog(True)
      Catch ex As Exception
        Fehler.Message.Show(ex)
      End Try
    End Sub

    Private Function CanOkExecute(obj As Object) As Boolean
      Return Not FilePath.Name.IsEmpty AndAlso Not FilePath.NetworkPath.IsEmpty AndAlso ErrorCount = 0
    End Function

    Public Sub SetValidationError(newError As Boolean)
      If newError Then
        ErrorCount += 1
      Else
        ErrorCount -= 1
      End If
      ' Assumes OkCommand has already been read, so _okCommand exists; re-evaluates OK against the
      ' new count.
      _okCommand.Invalidate()
    End Sub

    Private Sub FilePath_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
      If e.PropertyName = "Name" Then
        Me._okCommand.Invalidate()
      End If
      If e.PropertyName = "NetworkPath" Then
        Me._okCommand.Invalidate()
      End If
    End Sub
  End Class
End Namespace
