' Wraps a column settings control with its hide-in-view option collapsed and exposes that
' control's view model, fetched once and cached. A failure while fetching is logged and returns
' Nothing, and the next access tries again.
Imports CynoDor.Project.Management.Client.Fehler

Namespace Manager
Public Class MultiEditorColumnSettings

    Private _columnSettings As GroupManagement.ViewModel.ColumnSettingsVM

    Public Sub New()
        InitializeComponent()
        Me.ColumnSettingsCtrl.ColHideInView.Visibility = System.Windows.Visibility.Collapsed
    End Sub

    Public ReadOnly Property ColumnSettings As GroupManagement.ViewModel.ColumnSettingsVM
        Get
            If _columnSettings Is Nothing Then
                Try
                    _columnSettings = ColumnSettingsCtrl.ViewModel
                Catch ex As Exception
                    Protocol.Write(ex)
                End Try
            End If
            Return _columnSettings
        End Get
    End Property

End Class
End Namespace
