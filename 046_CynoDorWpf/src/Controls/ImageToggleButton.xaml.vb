' A toggle button whose content shows an image path and a caption, both held as string dependency
' properties that default to an empty string. The constructor makes the control itself the data
' context of its inner content grid, so the XAML inside can bind straight to ImageSource and Text.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Namespace Controls
Public Class ImageToggleButton
    Inherits ToggleButton

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ' DataContext instellen van het contentpresenterinhoud om te kunnen binden in xaml
        GrdButtonContent.DataContext = Me
    End Sub

#End Region

#Region "ImageSource property"
    Public Shared ReadOnly ImageSourceProperty As DependencyProperty = DependencyProperty.RegisterAttached("ImageSource", GetType(String), GetType(ImageToggleButton), New FrameworkPropertyMetadata(String.Empty))

    Public Property ImageSource() As String
        Get
            Return CType(GetValue(ImageSourceProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(ImageSourceProperty, value)
        End Set
    End Property
#End Region

#Region "Text property"
    ''' <summary>
    ''' Registered under the name "Text", matching the CLR wrapper rather than the field name.
    ''' </summary>
    Public Shared ReadOnly ButtonTextProperty As DependencyProperty = DependencyProperty.RegisterAttached("Text", GetType(String), GetType(ImageToggleButton), New FrameworkPropertyMetadata(String.Empty))

    Public Property Text() As String
        Get
            Return CType(GetValue(ButtonTextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(ButtonTextProperty, value)
        End Set
    End Property
#End Region

End Class
End Namespace
