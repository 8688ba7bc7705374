' Window-level view model that wraps one LinkManagerControlVM. The shadowed WriteOnly properties
' pass the context type, groups, user and argument straight to that inner model, and selection
' also goes through it. WithEvents lets this class hear changes to the inner SelectedTableRelation
' and announce them again, so the OK command can check once more whether a relation is chosen.
' Pressing OK first ends the inner edit. It then raises CloseWindowOK only when the selected
' relation reports itself valid; otherwise a message box asks the user to complete the input.
Imports System.Windows.Input
Imports CynoDor.SharedUI.Extensions
Imports CynoDor.Project.Management.Shared

Namespace Manager.ViewModel
Public Class LinkManagerWindowVM
    Inherits BaseManagerVM

    Public Sub New()
    End Sub
    Public ReadOnly Property OkCommand As ICommand = New SharedUI.Commands.ViewModelCommand(Of LinkManagerWindowVM)(Me, AddressOf CanOK, AddressOf ExecuteOKCommand)

    ''' <summary>
    ''' Shadows hides a base member of the same name; assignments here are not stored in this class
    ''' and reach only the inner control model.
    ''' </summary>
    Public Shadows WriteOnly Property ContextType As ContextType
        Set(value As ContextType)
            ViewModelLinkControlVM.ContextType = value
        End Set
    End Property

    Public Shadows WriteOnly Property Groups As List(Of ManagementData.Group)
        Set(value As List(Of ManagementData.Group))
            ViewModelLinkControlVM.Groups = value
        End Set
    End Property

    Public Shadows WriteOnly Property User As ManagementData.User
        Set(value As ManagementData.User)
            ViewModelLinkControlVM.User = value
        End Set
    End Property

    Public Shadows WriteOnly Property Argument As String
        Set(value As String)
            ViewModelLinkControlVM.Argument = value
        End Set
    End Property

    ''' <summary>
    ''' Created once together with the window model; WithEvents is what lets
    ''' ViewmodelPropertyChanged subscribe to this instance's PropertyChanged.
    ''' </summary>
    Private WithEvents _linkControlVM As New LinkManagerControlVM
    Public ReadOnly Property ViewModelLinkControlVM As LinkManagerControlVM
        Get
            Return _linkControlVM
        End Get
    End Property

    Private Function CanOK() As Boolean
        ' OK is enabled only while the inner model has a selected relation; the null-conditional
        ' turns a missing inner model into False.
        Return ViewModelLinkControlVM?.SelectedTableRelation IsNot Nothing
    End Function

    ''' <summary>
    ''' Only a change of SelectedTableRelation is forwarded; any exception raised while notifying is
    ''' shown to the user and does not escape the event handler.
    ''' </summary>
    Private Sub ViewmodelPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _linkControlVM.PropertyChanged
        Try
            Select Case e.PropertyName
                Case NameOf(_linkControlVM.SelectedTableRelation)
                    RaisePropertyChanged(NameOf(CanOK))
            End Select
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub ExecuteOKCommand()
        ' EndEdit runs before the validity check, so the check sees the state left after editing
        ' ends.
        ViewModelLinkControlVM.EndEdit()
        ' Comparing with True treats a missing relation like an invalid one: both show the message
        ' and keep the window open.
        If SelectedTableRelation?.IsValid = True Then
            RaiseEvent CloseWindowOK()
        Else
            [Shared].Helper.MessageBoxOk($"Die Verknüpfung ist nicht valide.{Environment.NewLine}Bitte vervollständigen oder korrigieren Sie Ihre Eingabe.", "")
        End If
    End Sub

    Private _IsReadonlyControl As Boolean

    Public Property IsReadonlyControl() As Boolean
        Get
            Return _IsReadonlyControl
        End Get
        Set(value As Boolean)
            _IsReadonlyControl = value
        End Set
    End Property

    Public Event CloseWindowOK()
    Public Property SelectedTableRelation As TableRelationVM
        Get
            Return ViewModelLinkControlVM.SelectedTableRelation
        End Get
        Set(value As TableRelationVM)
            ' The relation is looked up by its TableRelationId in the inner model; the instance
            ' passed in is not stored itself.
            ViewModelLinkControlVM.SelectTableRelation(value.TableRelationId)
            RaisePropertyChanged(NameOf(SelectedTableRelation))
            RaisePropertyChanged("CanOk")
        End Set
    End Property

    Public Sub SelectTableRelation(trID As Guid)
        ViewModelLinkControlVM.SelectTableRelation(trID)
    End Sub

    Public Sub Refresh()
        ' RefreshAsync is called without Await, so the notification below is raised as soon as the
        ' call returns.
        ViewModelLinkControlVM.RefreshAsync()
        RaisePropertyChanged(NameOf(ViewModelLinkControlVM))
    End Sub
End Class
End Namespace
