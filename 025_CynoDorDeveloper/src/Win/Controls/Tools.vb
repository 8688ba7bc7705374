Namespace Win.Controls
    ''' <summary>
    ''' File handling the document and file boxes share.
    ''' </summary>
    Friend Module Tools

        ''' <summary>
        ''' A MapInfo table (.tab) is opened in MapInfo instead of the shell; handled tells the caller not to start it.
        ''' </summary>
        Friend Sub TabFileHandler(fileName As String, ByRef handled As Boolean)
            handled = False
            If String.IsNullOrEmpty(fileName) OrElse Not IO.Path.GetExtension(fileName).Equals(".tab", StringComparison.OrdinalIgnoreCase) Then Return
            handled = Info.AppGis.Execute($"Open Table ""{fileName}"" Interactive")
        End Sub

    End Module
End Namespace
