' Check box with an image. The constructor makes chkBox1's DataContext this control, so bindings
' inside chkBox1 resolve against its ImageSource, IsChecked and IsCheckboxFocusable properties.
' The two Boolean properties bind two-way by default, so a source bound to them is updated when
' they change without Mode=TwoWay being set.
Imports System.Windows
Imports System.Windows.Media

Namespace Controls
''' <summary>
''' Interaction logic for ImageCheckBox.xaml
''' </summary>
Public Class ImageCheckBox
    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        chkBox1.DataContext = Me
    End Sub


    ''' <summary>
    ''' Registered without metadata, so ImageSource defaults to Nothing and has no change callback.
    ''' </summary>
    Public Shared ReadOnly ImageSourceProperty As DependencyProperty = DependencyProperty.Register("ImageSource", GetType(ImageSource), GetType(ImageCheckBox))


    Public Property ImageSource As ImageSource
        Get
            Return GetValue(ImageSourceProperty)
        End Get
        Set(ByVal value As ImageSource)
            SetValue(ImageSourceProperty, value)
        End Set
    End Property


#Region "IsChecked"
    Public Property IsChecked As Boolean?
        Get
            Return DirectCast(GetValue(IsCheckedProperty), Boolean?)
        End Get
        Set(value As Boolean?)
            SetValue(IsCheckedProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Nullable so the indeterminate state can be held; defaults to False.
    ''' </summary>
    Public Shared ReadOnly IsCheckedProperty As DependencyProperty = DependencyProperty.Register("IsChecked", GetType(Boolean?), GetType(ImageCheckBox),
        New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
#End Region

#Region "IsCheckboxFocusable"
    Public Property IsCheckboxFocusable As Boolean
        Get
            Return DirectCast(GetValue(IsCheckboxFocusableProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsCheckboxFocusableProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default is True.
    ''' </summary>
    Public Shared ReadOnly IsCheckboxFocusableProperty As DependencyProperty = DependencyProperty.Register("IsCheckboxFocusable", GetType(Boolean), GetType(ImageCheckBox),
        New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
#End Region

End Class

End Namespace
