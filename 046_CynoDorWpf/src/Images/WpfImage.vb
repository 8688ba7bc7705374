' Holds one image both as a System.Drawing bitmap and as a WPF BitmapImage. Setting the bitmap or
' an icon path refreshes the WPF copy through LoadBitmapImageFromDrawingBitmap. That method writes
' the bitmap as PNG to a memory stream, disposes the bitmap and decodes the stream. Any failure in
' that method yields Nothing.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging

Namespace Images
Public Class WpfImage
    Private mDrawingBitmap As System.Drawing.Bitmap
    Private mWpfBitmapImage As System.Windows.Media.Imaging.BitmapImage
    Private mIconPath As String

    Public Property DrawingBitmap As System.Drawing.Bitmap
        Get
            Return mDrawingBitmap
        End Get
        Set(value As System.Drawing.Bitmap)
            mDrawingBitmap = value
            'Hier kann die Drawing-Grafik in die WPF-Grafik übernommen werden)
            mWpfBitmapImage = LoadBitmapImageFromDrawingBitmap(If(mDrawingBitmap Is Nothing, Nothing, DirectCast(mDrawingBitmap.Clone(), System.Drawing.Bitmap)))
        End Set
    End Property

    Public Property WpfBitmapImage As System.Windows.Media.Imaging.BitmapImage
        Get
            Return mWpfBitmapImage
        End Get
        Set(value As System.Windows.Media.Imaging.BitmapImage)
            mWpfBitmapImage = value
        End Set
    End Property

    Public Property IconPath As String
        Get
            Return mIconPath
        End Get
        Set(value As String)
            mIconPath = value
            ' The file is loaded at once, so an invalid path throws here after mIconPath has
            ' already changed.
            mDrawingBitmap = New System.Drawing.Bitmap(mIconPath)
            'Hier kann die von einer Iconpath geladene Drawing-Grafik in die WPF-Grafik übernommen werden)
            mWpfBitmapImage = LoadBitmapImageFromDrawingBitmap(mDrawingBitmap)
        End Set
    End Property

    Private Function LoadBitmapImageFromPath(ByVal path As String) As BitmapImage
        Dim curBitmap As System.Drawing.Bitmap
        curBitmap = New System.Drawing.Bitmap(path)
        Return LoadBitmapImageFromDrawingBitmap(curBitmap)
    End Function

    Private Function LoadBitmapImageFromDrawingBitmap(ByVal bitm As System.Drawing.Bitmap) As BitmapImage
        Try
            Dim ms As New MemoryStream()
            bitm.Save(ms, ImageFormat.Png)

            If bitm IsNot Nothing Then
                bitm.Dispose()
            End If
            bitm = Nothing

            ' Save leaves the stream positioned at its end, and rewinding lets the decoder read
            ' the PNG from the start.
            ms.Seek(0, SeekOrigin.Begin)
            Dim bitI As New BitmapImage()
            bitI.BeginInit()
            ' OnLoad decodes the whole image during EndInit, so the stream can be closed below
            ' without losing the pixels.
            bitI.CacheOption = BitmapCacheOption.OnLoad
            bitI.StreamSource = ms
            bitI.EndInit()

            ms.Flush()
            ms.Close()
            ms = Nothing
            Return bitI
        Catch ex As System.Exception
            'Fehler ignorieren
        End Try

        Return Nothing
    End Function
End Class
End Namespace
