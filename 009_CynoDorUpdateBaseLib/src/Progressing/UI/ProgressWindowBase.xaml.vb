' A window that refuses every close request, such as the title bar or Alt+F4. It closes only
' through its own Close method, which clears the blocking flag first and then closes.
Imports System.ComponentModel

Namespace Progressing.UI

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' ProgressWindowBase class
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class ProgressWindowBase

#Region "Private Members"

        ''' <summary>
        ''' While this is True, the Closing handler cancels the close. Only Close sets it to False.
        ''' </summary>
        Private _doNotCloseWindow As Boolean = True

#End Region

#Region "Constructor"

        Public Sub New()
            Me.InitializeComponent()
            AddHandler Closing, AddressOf Me.Window_Closing
        End Sub

#End Region

#Region "Events"

        Private Sub Window_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
            e.Cancel = _doNotCloseWindow
        End Sub

#End Region

#Region "Methods"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Close method that allows the caller to close the windows.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Shadows Sub Close()
            ' Close is Shadows, so a call made through a plain Window reference reaches the base
            ' Close and is still cancelled.
            Me._doNotCloseWindow = False
            MyBase.Close()
        End Sub

#End Region

    End Class

End Namespace
