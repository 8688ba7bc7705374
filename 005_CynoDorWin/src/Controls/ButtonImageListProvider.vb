' Creates one shared provider instance on first request and returns that instance's imlButtonPics
' image list to every caller.
Namespace Controls
Public Class ButtonImageListProvider

    Private Shared mButtonImageListProvider As ButtonImageListProvider

    Public Shared Function GetImageList() As ImageList

        ' Later calls reuse the stored instance, so each caller gets the same image list.
        If (mButtonImageListProvider Is Nothing) Then
            mButtonImageListProvider = New ButtonImageListProvider()
        End If

        Return mButtonImageListProvider.imlButtonPics
    End Function

End Class
End Namespace
