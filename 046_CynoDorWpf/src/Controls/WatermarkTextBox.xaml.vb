' Builds a text box with a placeholder: InputText is kept in step with the editable tbUserInput,
' and DefaultText is shown in a separate tbDefaultInput. Writes to InputText reach tbUserInput
' through a change callback, and typing reaches InputText through the TextChanged handler. The
' loop stops because setting an equal value raises no further change. Two multi-value converters
' turn Boolean binding inputs into a Brush and a Visibility.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Controls
Partial Public Class WatermarkTextBox : Inherits UserControl

#Region "Properties"
    ''' <summary>
    ''' Both properties are registered with only a change callback, so their default is Nothing and
    ''' bindings on them are one-way unless they ask for TwoWay.
    ''' </summary>
    Public Shared ReadOnly DefaultTextProperty As DependencyProperty = DependencyProperty.Register(
     "DefaultText", GetType(String), GetType(WatermarkTextBox), New PropertyMetadata(AddressOf WatermarkTextBoxDefaultTextChanged))

    Public Shared ReadOnly InputTextProperty As DependencyProperty = DependencyProperty.Register(
     "InputText", GetType(String), GetType(WatermarkTextBox), New PropertyMetadata(AddressOf WatermarkTextBoxTextChanged))

#End Region

#Region "Properties Set"
    Public Property DefaultText() As String
        Get
            Return GetValue(DefaultTextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(DefaultTextProperty, value)
        End Set
    End Property

    Public Property InputText() As String
        Get
            Return GetValue(InputTextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(InputTextProperty, value)
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        ' Exceptions from InitializeComponent go to Fehler.Message.Show instead of being rethrown,
        ' so the constructor returns even when loading the markup fails.
        Try
            InitializeComponent()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub
#End Region

#Region "ChangeCallback / OnChanged"
    Public Shared Sub WatermarkTextBoxTextChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' Example: setting InputText to "x" writes "x" to tbUserInput. Its TextChanged then
        ' assigns InputText = "x" again, an equal value, so this callback does not run a second
        ' time.
        CType(sender, WatermarkTextBox).tbUserInput.Text = CStr(e.NewValue)
    End Sub
    Public Shared Sub WatermarkTextBoxDefaultTextChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        CType(sender, WatermarkTextBox).tbDefaultInput.Text = CStr(e.NewValue)
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' Runs on every keystroke, so InputText and any binding on it follow the text immediately
    ''' rather than on focus loss.
    ''' </summary>
    Private Sub tbUserInput_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tbUserInput.TextChanged
        InputText = tbUserInput.Text
    End Sub
#End Region


End Class

#Region "Converters"
''' <summary>
''' Returns Transparent only when values(0) is a Boolean True; any other type, such as an unset
''' binding value, yields White. values(0) must not be Nothing, since GetType is called on it.
''' </summary>
Public Class WatermarkHelperInput : Implements IMultiValueConverter
    Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        If values(0).GetType Is GetType(Boolean) Then
            If values(0) Then
                Return New SolidColorBrush(Colors.Transparent)
            Else
                Return New SolidColorBrush(Colors.White)
            End If
        Else
            Return New SolidColorBrush(Colors.White)
        End If
    End Function
    ''' <summary>
    ''' Throws, so this converter suits only one-way multi-bindings.
    ''' </summary>
    Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
''' <summary>
''' Returns Collapsed when the first three values are all Booleans and values(1) is True, values(2)
''' is True, or values(0) is False. Otherwise it returns Visible, including when any of them is not
''' a Boolean.
''' </summary>
Public Class WatermarkHelperDefault : Implements IMultiValueConverter
    Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' And and Or do not short-circuit, so values must hold at least three non-Nothing entries,
        ' or the indexing or GetType call fails.
        If values(0).GetType Is GetType(Boolean) And values(1).GetType Is GetType(Boolean) And values(2).GetType Is GetType(Boolean) Then
            Dim lHasIsFocused As Boolean
            If values(0) Then
                lHasIsFocused = False
            Else
                lHasIsFocused = True
            End If
            Dim lHasHasText As Boolean = values(1)
            Dim lHasSpecificText As Boolean = values(2)
            ' Example: (True, False, False) gives lHasIsFocused False and returns Visible, while
            ' (False, False, False) gives lHasIsFocused True and returns Collapsed.
            If lHasHasText Or lHasIsFocused Or lHasSpecificText Then
                Return Visibility.Collapsed
            End If
        End If
        Return Visibility.Visible
    End Function
    Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
#End Region
End Namespace
