' Shows a hint window whose view model is created lazily and given this window as its Owner. When
' the view model raises CloseWindow, the window records the user's "don't show again" choice under
' the geoHintText key in the user's app data, then closes itself.
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.ViewModel

Public Class HintWindow
    Public Sub New(ByVal usr As User)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        User = usr

        ' "InitializeComponent()" immer nach dem Aufruf von InitializeComponent() hinzufügen.
        Try

            ' Reading HintWindowVM here creates the view model, which also attaches the
            ' CloseWindow handler through WithEvents.
            Me.DataContext = HintWindowVM

        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub
    Private Property User As User
    Private WithEvents _hintWindowVM As HintWindowVM
    Private ReadOnly Property HintWindowVM() As HintWindowVM
        Get
            If _hintWindowVM.IsNull Then
                _hintWindowVM = New HintWindowVM With {
                .Owner = Me
                }
            End If

            Return _hintWindowVM
        End Get
    End Property


    Private Sub ViewModelCloseWindowOK(ByVal dontShowHint As Boolean) Handles _hintWindowVM.CloseWindow
        Try
            If (dontShowHint) Then
                ' The flag is stored as the text of True.ToString(), and only when the user asked
                ' not to see the hint again.
                UserAppDataBL.AddUpdateUserAppData(User, ApplicationNameKey.geoHintText, UserAppDataKey.userAppData, True.ToString())
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
        ' Close sits outside the Try, so the window still closes when saving the preference fails.
        Me.Close()
    End Sub
End Class
