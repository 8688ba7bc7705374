' Wraps a text box and a check box in one user control whose dependency properties feed the inner
' parts. Text goes in through OnTextChanged, which copies it into TxtBox. It comes back out only
' when focus leaves, when HandleLostFocus copies TxtBox.Text into Text. CheckboxText and
' TextBoxWatermark are pushed by their change callbacks into ChkTextBox.Content and TxtBox.Tag.
' Because the grid's DataContext is the control itself, bindings in the XAML can reach these
' properties directly.
Imports System.ComponentModel

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Namespace Controls
''' <summary>
''' Interaction logic for CheckedTextBox.xaml
''' </summary>
Public Class CheckedTextBox
    Inherits UserControl


    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        mainGrd.DataContext = Me
        ' LostFocus bubbles up from the inner text box, so this handler gets the control as sender
        ' whenever TxtBox gives up focus; until then, typed characters do not reach Text.
        AddHandler Me.LostFocus, AddressOf HandleLostFocus
    End Sub


    Public Property Text As String
        Get
            Dim o As Object = GetValue(TextProperty)
            ' A stored Nothing passes through as Nothing instead of becoming an empty string.
            Return If(o IsNot Nothing, CStr(o), Nothing)
        End Get
        Set(ByVal value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Property TextBoxWatermark As String
        Get
            Dim o As Object = GetValue(TextBoxTagProperty)
            Return If(o IsNot Nothing, CStr(o), Nothing)
        End Get
        Set(ByVal value As String)
            SetValue(TextBoxTagProperty, value)
        End Set
    End Property

    Public Property CheckboxText As String
        Get
            Return DirectCast(GetValue(CheckboxTextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(CheckboxTextProperty, value)
        End Set
    End Property
    Public Shared ReadOnly CheckboxTextProperty As DependencyProperty =
  DependencyProperty.Register("CheckboxText", GetType(String), GetType(CheckedTextBox),
          New PropertyMetadata(Nothing, AddressOf CheckboxTextPropertyChanged))

    Private Shared Sub CheckboxTextPropertyChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim ctl As CheckedTextBox = DirectCast(sender, CheckedTextBox)
        ctl.CheckboxText_Changed(e)
    End Sub

    Private Sub CheckboxText_Changed(dependencyPropertyChangedEventArgs As DependencyPropertyChangedEventArgs)
        ' Change callbacks run only on a real change, so a CheckboxText left at its Nothing
        ' default never touches the check box content.
        ChkTextBox.Content = CheckboxText
    End Sub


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
    ''' Nullable so a three-state source can be bound; defaults to False, and two-way binding is the
    ''' default, so a bound source is updated without Mode=TwoWay.
    ''' </summary>
    Public Shared ReadOnly IsCheckedProperty As DependencyProperty = DependencyProperty.Register("IsChecked", GetType(Boolean?), GetType(CheckedTextBox),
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

    Public Shared ReadOnly IsCheckboxFocusableProperty As DependencyProperty = DependencyProperty.Register("IsCheckboxFocusable", GetType(Boolean), GetType(CheckedTextBox),
        New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
#End Region


#Region "Private methods"
    ''' <summary>
    ''' Registered under the name TextBoxWatermark, which is the name XAML and bindings must use.
    ''' Its default is an empty string, so OnTagChanged first runs when a different value is set.
    ''' </summary>
    Public Shared ReadOnly TextBoxTagProperty As DependencyProperty =
        DependencyProperty.Register("TextBoxWatermark", GetType(String), GetType(CheckedTextBox), New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnTagChanged, Nothing, True, UpdateSourceTrigger.PropertyChanged))

    Private Shared Sub OnTagChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim ctl As CheckedTextBox = DirectCast(sender, CheckedTextBox)
        ctl.Tag_Changed(e)
    End Sub

    Private Sub Tag_Changed(dependencyPropertyChangedEventArgs As DependencyPropertyChangedEventArgs)
        TxtBox.Tag = TextBoxWatermark
    End Sub

    ''' <summary>
    ''' Two-way with the PropertyChanged trigger, so a bound source updates as soon as Text changes.
    ''' The empty-string default does not run OnTextChanged, so TxtBox keeps its XAML value until
    ''' Text is first set.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty =
       DependencyProperty.Register("Text", GetType(String), GetType(CheckedTextBox), New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnTextChanged, Nothing, True, UpdateSourceTrigger.PropertyChanged))
    ''' <summary>
    ''' Detaching before writing and reattaching after keeps exactly one LostFocus handler however
    ''' often Text changes.
    ''' </summary>
    Private Shared Sub OnTextChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        Dim sender As CheckedTextBox = TryCast(d, CheckedTextBox)

        If sender IsNot Nothing Then
            RemoveHandler sender.LostFocus, AddressOf HandleLostFocus
            ' This write does not loop back into Text, which changes only from outside or in
            ' HandleLostFocus.
            sender.TxtBox.Text = sender.Text
            AddHandler sender.LostFocus, AddressOf HandleLostFocus

        End If
    End Sub

    Private Shared Sub HandleLostFocus(sender As Object, e As RoutedEventArgs)
        Dim Box As CheckedTextBox = TryCast(sender, CheckedTextBox)
        If Box IsNot Nothing Then
            ' Example: the user types "abc" and tabs away; Text becomes "abc", OnTextChanged
            ' writes "abc" back into TxtBox with no visible change, and the binding source
            ' updates. Unchanged text fires no callback.
            Box.Text = Box.TxtBox.Text
        End If
    End Sub

#End Region

End Class
End Namespace
