' Button whose content grid takes the button itself as DataContext, so bindings in that grid read
' its ImageSource and Text properties.
Imports System.Windows
Imports System.Windows.Media

Namespace Controls
''' <summary>
''' Interaction logic for ImageButton.xaml
''' </summary>
Public Class ImageButton
    Inherits System.Windows.Controls.Button


    ''' <summary>
    ''' Registered as attached properties but used through instance properties here. ImageSource
    ''' defaults to Nothing, and Text defaults to an empty string.
    ''' </summary>
    Public Shared ReadOnly ImageSourceProperty As DependencyProperty = DependencyProperty.RegisterAttached("ImageSource", GetType(ImageSource), GetType(ImageButton), New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' The registered name is Text, not the field name, and that is the name XAML and bindings use.
    ''' </summary>
    Public Shared ReadOnly ButtonTextProperty As DependencyProperty = DependencyProperty.RegisterAttached("Text", GetType(String), GetType(ImageButton), New FrameworkPropertyMetadata(String.Empty))

    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        GrdButtonContent.DataContext = Me
    End Sub


    Public Property ImageSource As ImageSource
        Get
            Return GetValue(ImageSourceProperty)
        End Get
        Set(value As ImageSource)
            SetValue(ImageSourceProperty, value)
        End Set
    End Property


    Public Property Text As String

        Get
            Return DirectCast(GetValue(ButtonTextProperty), String)
        End Get
        Set(value As String)
            SetValue(ButtonTextProperty, value)
        End Set
    End Property


End Class

End Namespace
