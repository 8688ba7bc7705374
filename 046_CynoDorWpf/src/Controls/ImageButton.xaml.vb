' A XAML-backed button whose image path and caption are dependency properties defaulting to an
' empty string; the constructor makes the control itself the data context of its inner content
' grid.
Imports System.Windows

Namespace Controls
	''' <summary>
	''' Interaktionslogik für ImageButton.xaml
	''' </summary>
	Public Class ImageButton

		Public Shared ReadOnly ImageSourceProperty As DependencyProperty = DependencyProperty.RegisterAttached("ImageSource", GetType(String), GetType(ImageButton), New FrameworkPropertyMetadata(String.Empty))
		''' <summary>
		''' Registered as "Text", matching the CLR wrapper below, although the field is named
		''' ButtonTextProperty.
		''' </summary>
		Public Shared ReadOnly ButtonTextProperty As DependencyProperty = DependencyProperty.RegisterAttached("Text", GetType(String), GetType(ImageButton), New FrameworkPropertyMetadata(String.Empty))

		Public Property ImageSource As String
			Get
				Return CType(Me.GetValue(ImageSourceProperty), String)
			End Get
			Set(value As String)
				Me.SetValue(ImageSourceProperty, value)
			End Set
		End Property

		Public Property Text As String
			Get
				Return CType(Me.GetValue(ButtonTextProperty), String)
			End Get
			Set(value As String)
				Me.SetValue(ButtonTextProperty, value)
			End Set
		End Property

		Public Sub New()

			' Dieser Aufruf ist für den Designer erforderlich.
			InitializeComponent()

			' Code nach dem Aufruf von "InitializeComponent" hinzufügen.
			Me.GrdButtonContent.DataContext = Me
		End Sub
	End Class
End Namespace
