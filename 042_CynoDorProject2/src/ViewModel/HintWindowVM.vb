' Backs a welcome hint window by supplying the path of the help page to show, a DontShow flag for
' the view to bind, and a close command. Closing raises CloseWindow with the current DontShow
' value, and the listener closes the window and handles that choice.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Input
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI
Imports CynoDor.SharedUI.ViewModel
Imports System.Windows.Controls
Imports CynoDor.Project.ManagementData
Imports System.Xaml
Imports System.Windows.Resources
Imports ProjektManagementDataStoreBL = CynoDor.Project.Management.Shared.ProjektManagementDataStoreBL

Namespace ViewModel
Public Class HintWindowVM
    Inherits SharedUI.ViewModel.ViewModelBase


    Public Event CloseWindow(ByVal dontShowHint As Boolean)

#Region "Commands"

#Region "CloseCommand"
    Public ReadOnly Property CloseCommand As System.Windows.Input.ICommand
        Get
            ' Created on first access and reused afterwards; it is always executable.
            If ObjectExtensions.IsNull(Me._closeCommand) Then
                Me._closeCommand = New ViewModelCommand(Of HintWindowVM)(Me, Function() True, Sub() Me.ExecuteCancelCommand())
            End If
            Return Me._closeCommand
        End Get
    End Property
    Private _closeCommand As System.Windows.Input.ICommand

#End Region

#End Region

    Private _dontShow As Boolean

    Public Property DontShow As Boolean
        Get
            Return Me._dontShow
        End Get
        Set(ByVal value As Boolean)
            Me._dontShow = value
            RaisePropertyChanged("DontShow")
        End Set
    End Property
    Private _hintUri As String

    Public ReadOnly Property HintUri As String
        Get
            ' Resolved on first read to Willkommen.htm in the help directory and cached from then
            ' on; the property raises no change notification.
            If StringExtensions.IsEmpty(Me._hintUri) Then
                Me._hintUri = IO.Path.Combine(Globals.Info.HelpDirectory, "Willkommen.htm")
            End If
            Return Me._hintUri
        End Get
    End Property

    Private Sub ExecuteCancelCommand()
        RaiseEvent CloseWindow(DontShow)
    End Sub

End Class
End Namespace
