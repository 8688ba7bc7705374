' Modal dialog that asks for the password of a zip file and checks it before closing. The
' constructor stores the file name, focuses the password box and sets whether OK is enabled. The
' change handler then keeps OK enabled while the box is non-empty. On OK, Zip.CheckPassword tests
' the entry against the stored file. A match sets DialogResult to True, and otherwise a warning is
' shown and the dialog stays open. Callers read the entered text through ImportZipPwdvalue.
Option Explicit On
Option Strict On

Imports System
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.Tools

Partial Public Class ImportZipPwdWindow
    ''' <summary>
    ''' Set in the constructor and read by the OK handler to name the zip file the password is
    ''' checked against.
    ''' </summary>
    Private Property ZipFilename As String

    ''' <summary>
    ''' Konstructor
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <remarks></remarks>
    Public Sub New(fileName As String)

        Try
            ' This call is required by the designer.

            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

            ZipFilename = fileName

            'Focus setzen
            ImportZipPwd.Focus()

            'Überprüfen ob OK enabled sein soll
            SetOkEnabled()
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so construction completes even if
            ' initialization fails.
            Fehler.Message.Show(ex)
        End Try

    End Sub

    Private Sub ImportZipPwd_Changed(sender As Object, e As System.Windows.RoutedEventArgs)

        Try
            If Me.ImportZipPwd.Password.Length > 0 Then
                Me.btnOK.IsEnabled = True
            Else
                Me.btnOK.IsEnabled = False

            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Beschreibt den OK Button
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetOkEnabled()

        Try
            If Me.ImportZipPwd.Password.Length > 0 Then
                Me.btnOK.IsEnabled = True
            Else
                Me.btnOK.IsEnabled = False

            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub

    ''' <summary>
    ''' gibt die Password value wider
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ImportZipPwdvalue As String
        Get
            Return Me.ImportZipPwd.Password
        End Get
    End Property

    Private Sub btnOk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click

        Try
            If Zip.CheckPassword(Me.ZipFilename, Me.ImportZipPwd.Password) Then
                ' Setting DialogResult on a window opened with ShowDialog closes it and returns
                ' True to the caller.
                Me.DialogResult = True

            Else
                ' DialogResult stays unset here, so the window remains open for another attempt.
                Fehler.Message.Show(New WarningException("Das Kennwort ist nicht korrekt!"))

            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try


    End Sub

    Private Sub btnClose_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        Try
            ' False tells the caller the password entry was cancelled.
            Me.DialogResult = False
            Me.Close()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

End Class
