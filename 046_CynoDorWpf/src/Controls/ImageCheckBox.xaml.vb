' A XAML-backed checkbox with an image, exposing ImageSource, a nullable IsChecked and
' IsCheckboxFocusable as dependency properties; the constructor makes the control the data context
' of the inner chkBox1, so bindings in the markup resolve against this instance.
Imports System.Windows

Namespace Controls
	''' <summary>
	''' Interaktionslogik für ImageCheckBox.xaml
	''' </summary>
	Public Class ImageCheckBox
		''' <summary>
		''' Registered without metadata, so ImageSource starts as Nothing, unlike the empty-string
		''' default in ImageButton.
		''' </summary>
		Public Shared ReadOnly ImageSourceProperty As DependencyProperty = DependencyProperty.Register("ImageSource", GetType(String), GetType(ImageCheckBox))
		''' <summary>
		''' Boolean? allows an indeterminate Nothing state; BindsTwoWayByDefault makes a binding on
		''' IsChecked push changes back to its source without Mode=TwoWay.
		''' </summary>
		Public Shared ReadOnly IsCheckedProperty As DependencyProperty = _
			DependencyProperty.Register("IsChecked", GetType(Boolean?), GetType(ImageCheckBox), New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
		Public Shared ReadOnly IsCheckboxFocusableProperty As DependencyProperty = _
			DependencyProperty.Register("IsCheckboxFocusable", GetType(Boolean), GetType(ImageCheckBox), New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

		Public Property ImageSource As String
			Get
				Return CType(Me.GetValue(ImageSourceProperty), String)
			End Get
			Set(value As String)
				Me.SetValue(ImageSourceProperty, value)
			End Set
		End Property

		Public Property IsChecked As Boolean?
			Get
				Return CType(Me.GetValue(IsCheckedProperty), Boolean?)
			End Get
			Set(value As Boolean?)
				Me.SetValue(IsCheckedProperty, value)
			End Set
		End Property

		Public Property IsCheckboxFocusable As Boolean
			Get
				Return CType(Me.GetValue(IsCheckboxFocusableProperty), Boolean)
			End Get
			Set(value As Boolean)
				Me.SetValue(IsCheckboxFocusableProperty, value)
			End Set
		End Property

		Public Sub New()

			' Dieser Aufruf ist für den Designer erforderlich.
			InitializeComponent()

			' Code nach dem Aufruf von "InitializeComponent" hinzufügen.
			Me.chkBox1.DataContext = Me
		End Sub
	End Class
End Namespace
