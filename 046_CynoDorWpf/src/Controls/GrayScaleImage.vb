Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Namespace Controls
	''' <summary>
	''' A simple GrayScale-Toggle-Image
	''' </summary>
	Public Class GrayScaleImage
		Inherits System.Windows.Controls.Image

		Public Shared ReadOnly GrayScaleProperty As DependencyProperty = DependencyProperty.Register("GrayScale", GetType(Boolean), GetType(GrayScaleImage), New FrameworkPropertyMetadata(True, AddressOf GrayScalePropertyChanged))

		Private _OriginalSource As ImageSource
		''' <summary>
		''' Toggle the GrayScaleFilter with the GrayScale-Switch
		''' </summary>
		''' <returns></returns>
		Public Property GrayScale As Boolean
			Get
				Return CType(Me.GetValue(GrayScaleProperty), Boolean)
			End Get
			Set(value As Boolean)
				Me.SetValue(GrayScaleProperty, value)
			End Set
		End Property

		''' <summary>
		''' Should contain the original Source Image
		''' </summary>
		''' <returns></returns>
		Public Property OriginalSource As ImageSource
			Get
				Return Me._OriginalSource
			End Get
			Set(value As ImageSource)
				Me._OriginalSource = value
			End Set
		End Property

		Public Sub New()
			Me.SnapsToDevicePixels = True
			Me.Stretch = Media.Stretch.None
		End Sub

		Private Shared Sub TryGreyScale(ByVal grayimage As GrayScaleImage)
			Dim currentbitmap As ImageSource
			' False selects the dimmed gray look; the default True shows the colour image.
			If grayimage.GrayScale = False Then
				currentbitmap = grayimage.Source
				If IsNothing(currentbitmap) = False Then
					' The source must be a BitmapSource, because DirectCast throws for other image
					' sources. The gray format drops transparency.
					Dim graybmp As New FormatConvertedBitmap(DirectCast(currentbitmap, BitmapSource), PixelFormats.Gray32Float, Nothing, 0.0)
					grayimage.Source = graybmp
					' The original image as opacity mask brings back the transparent areas lost in
					' the gray conversion.
					grayimage.OpacityMask = New ImageBrush(currentbitmap)
					grayimage.Opacity = 0.4
				Else
					' Without a source image the control is only dimmed.
					grayimage.Opacity = 0.25
				End If
			Else
				grayimage.Source = grayimage.OriginalSource
				grayimage.Opacity = 1
			End If
		End Sub

		Public Shared Sub GrayScalePropertyChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
			Dim grayimage As GrayScaleImage = CType(sender, GrayScaleImage)
			' The original is captured when gray is switched on or while OriginalSource is Nothing,
			' and switching back shows that image.
			If IsNothing(grayimage.OriginalSource) OrElse grayimage.GrayScale = False Then grayimage.OriginalSource = grayimage.Source
			TryGreyScale(grayimage)
		End Sub
	End Class
End Namespace
