' Wraps an inner text box (TxtBox) and a checkbox (ChkTextBox) in one control whose values live in
' dependency properties. Change callbacks push changes to Text, TextBoxWatermark and CheckboxText
' into the inner controls. Text typed into TxtBox flows back into Text only when focus leaves,
' through the LostFocus handler. IsChecked and IsCheckboxFocusable have no callback here, and
' nothing in this code copies them into the inner controls.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Controls
Public Class CheckedTextBox

    ''' <summary>
    ''' Setting the grid's DataContext to the control itself makes bindings declared inside mainGrd
    ''' resolve against this control's own properties.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.mainGrd.DataContext = Me
        ' LostFocus is a bubbling routed event, so this handler also runs when TxtBox itself loses
        ' focus, for example when focus moves from the text box to the checkbox.
        AddHandler Me.LostFocus, AddressOf HandleLostFocus

    End Sub

#Region "Properties"
    Public Property Text() As String
        Set(ByVal value As String)
            Me.SetValue(TextProperty, value)
        End Set
        Get
            Return Me.GetValue(TextProperty)
        End Get
    End Property

    Public Property TextBoxWatermark() As String
        Set(ByVal value As String)
            Me.SetValue(TextBoxTagProperty, value)
        End Set
        Get
            Return Me.GetValue(TextBoxTagProperty)
        End Get
    End Property

    Public Property CheckboxText() As String
        Set(ByVal value As String)
            Me.SetValue(CheckboxTextProperty, value)
        End Set
        Get
            Return DirectCast(Me.GetValue(CheckboxTextProperty), String)
        End Get
    End Property

    Public Property IsChecked() As Boolean?
        Set(ByVal value As Boolean?)
            Me.SetValue(IsCheckedProperty, value)
        End Set
        Get
            Return DirectCast(Me.GetValue(IsCheckedProperty), Boolean?)
        End Get
    End Property

    Public Property IsCheckboxFocusable() As Boolean
        Set(ByVal value As Boolean)
            Me.SetValue(IsCheckboxFocusableProperty, value)
        End Set
        Get
            Return DirectCast(Me.GetValue(IsCheckboxFocusableProperty), Boolean)
        End Get
    End Property

    ''' <summary>
    ''' The default is False rather than Nothing, so an unbound IsChecked starts unchecked. It binds
    ''' two-way by default, so a plain binding on IsChecked writes changes made here back to its
    ''' source.
    ''' </summary>
    Public Shared ReadOnly IsCheckedProperty As DependencyProperty = DependencyProperty _
                           .Register("IsChecked", GetType(Boolean?), GetType(CheckedTextBox), _
                            New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Shared ReadOnly IsCheckboxFocusableProperty As DependencyProperty = DependencyProperty _
                          .Register("IsCheckboxFocusable", GetType(Boolean), GetType(CheckedTextBox), _
                           New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    ''' <summary>
    ''' This property is registered under the name TextBoxWatermark. Its metadata gives an
    ''' empty-string default, two-way binding by default, OnTagChanged as the change callback, no
    ''' coercion, no animation, and a default UpdateSourceTrigger of PropertyChanged, so bound
    ''' sources update on every change rather than on focus loss.
    ''' </summary>
    Public Shared ReadOnly TextBoxTagProperty As DependencyProperty = DependencyProperty _
                           .Register("TextBoxWatermark", GetType(String), GetType(CheckedTextBox), _
                            New FrameworkPropertyMetadata("",
                                                          FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                                          AddressOf OnTagChanged, Nothing, True, UpdateSourceTrigger.PropertyChanged))
    ''' <summary>
    ''' The metadata matches the watermark property. A binding source sees each new Text value at
    ''' once, but Text itself changes only when set from outside or on LostFocus.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty _
                          .Register("Text", GetType(String), GetType(CheckedTextBox), _
                           New FrameworkPropertyMetadata("",
                                                         FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                                         AddressOf OnTextChanged, Nothing, True, UpdateSourceTrigger.PropertyChanged))

    ''' <summary>
    ''' Plain PropertyMetadata with a default of Nothing, so unlike the other properties it binds
    ''' one-way unless a binding asks for TwoWay.
    ''' </summary>
    Public Shared ReadOnly CheckboxTextProperty As DependencyProperty = DependencyProperty _
                .Register("CheckboxText", GetType(String), GetType(CheckedTextBox),
                            New PropertyMetadata(Nothing, AddressOf CheckboxTextPropertyChanged))

#End Region

#Region "BindingMethoden"

    Private Shared Sub CheckboxTextPropertyChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        CType(sender, CheckedTextBox).CheckboxText_Changed(e)
    End Sub

    ''' <summary>
    ''' Reads the new value through the property rather than from the event args; both hold the same
    ''' string when the callback runs.
    ''' </summary>
    Private Sub CheckboxText_Changed(ByVal dependencyPropertyChangedEventArgs As DependencyPropertyChangedEventArgs)
        ChkTextBox.Content = CheckboxText
    End Sub

    Private Shared Sub OnTextChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim obj = TryCast(d, CheckedTextBox)
        If obj IsNot Nothing Then
            ' Remove then add keeps exactly one LostFocus subscription however often Text changes.
            ' The constructor attaches the handler first, so typing updates Text from the start.
            RemoveHandler obj.LostFocus, AddressOf HandleLostFocus
            ' Example: setting Text to "abc" from a bound source puts "abc" into TxtBox. When
            ' LostFocus later copies TxtBox back, the value is equal, so no callback fires.
            obj.TxtBox.Text = obj.Text
            AddHandler obj.LostFocus, AddressOf HandleLostFocus
        End If
    End Sub

    Private Shared Sub OnTagChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        CType(sender, CheckedTextBox).Tag_Changed(e)
    End Sub

    Private Sub Tag_Changed(ByVal dependencyPropertyChangedEventArgs As DependencyPropertyChangedEventArgs)
        ' Stores the watermark in TxtBox.Tag; nothing in this class reads it back.
        TxtBox.Tag = TextBoxWatermark
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Copies the typed text into Text. Setting an unchanged value raises no property change. A
    ''' different value runs OnTextChanged, which writes the same string back into TxtBox. The
    ''' TryCast guard skips any sender that is not a CheckedTextBox.
    ''' </summary>
    Private Shared Sub HandleLostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim so = TryCast(sender, CheckedTextBox)
        If so IsNot Nothing Then
            so.Text = so.TxtBox.Text
        End If
    End Sub
#End Region
End Class
End Namespace
