' Image that can show its source dimmed in gray. Setting GrayScale to False turns Source into a
' gray bitmap, keeps the old image as an opacity mask and lowers the opacity. Setting it back to
' True restores the source remembered in OriginalSource at full opacity. Nothing happens while
' GrayScale stays at its True default, because the change callback does not run for a default
' value.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace Controls
    Public Class GrayScaleImage
        Inherits System.Windows.Controls.Image


        Sub New()
            MyBase.New()
            SnapsToDevicePixels = True
            ' Stretch None draws the source at its own pixel size instead of filling the layout
            ' slot.
            Stretch = System.Windows.Media.Stretch.None

        End Sub

        Public Shared ReadOnly GrayScaleProperty As DependencyProperty = DependencyProperty.Register("GrayScale", GetType(Boolean), GetType(GrayScaleImage), New FrameworkPropertyMetadata(True, AddressOf GrayScalePropertyChanged))
        Public Property GrayScale() As Boolean
            Get
                Return DirectCast(GetValue(GrayScaleProperty), Boolean)
            End Get
            Set(value As Boolean)
                SetValue(GrayScaleProperty, value)
            End Set
        End Property

        '' new syntax.
        Public Property OriginalSource() As ImageSource

        Private Shared Sub TryGreyScale(ByVal grayimage As GrayScaleImage)
            Dim isgreyscale As Boolean = grayimage.GrayScale
            If isgreyscale = False Then
                Dim original As ImageSource = grayimage.Source
                If Not original Is Nothing Then

                    ' The cast throws InvalidCastException for a source that is not a
                    ' BitmapSource, such as a DrawingImage. Gray32Float has no alpha channel, so
                    ' the original image used as an opacity mask carries its transparency over to
                    ' the gray copy.
                    grayimage.Source = New FormatConvertedBitmap(CType(original, BitmapSource), PixelFormats.Gray32Float, Nothing, 0)
                    grayimage.OpacityMask = New ImageBrush(original)
                    grayimage.Opacity = 0.4

                Else
                    ' With no source there is nothing to convert, so only the opacity drops.
                    grayimage.Opacity = 0.25
                End If

            Else
                ''set to the save original one.
                grayimage.Source = grayimage.OriginalSource
                grayimage.Opacity = 1
            End If

        End Sub


        Public Shared Sub GrayScalePropertyChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim grayimage As GrayScaleImage = CType(sender, GrayScaleImage)

            ' Switching gray on caches the current Source, which GrayScale True restores.
            If grayimage.OriginalSource Is Nothing OrElse grayimage.GrayScale = False Then grayimage.OriginalSource = grayimage.Source   ''save.

            TryGreyScale(grayimage)
        End Sub

    End Class
End Namespace
