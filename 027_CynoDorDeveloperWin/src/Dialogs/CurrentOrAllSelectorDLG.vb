Namespace Win.Dialogs

Public Class CurrentOrAllSelectorDLG
    Friend Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Replaces the designer labels. rdo1 stays checked, so the current-record choice is the
    ''' default.
    ''' </summary>
    Public Sub New(rbtSingleString As String, rbtAllString As String)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        rdo1.Text = rbtSingleString
        rdo2.Text = rbtAllString
    End Sub

End Class
End Namespace
