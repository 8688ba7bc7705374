' A WPF user control for one labeled address entry: a text label above an editable combo box whose
' suggestions come from a bound list of strings. Each of its four dependency properties has a
' change callback that pushes the new value into the named child elements. Typed text flows back
' into AddressValue only when the control loses focus. The label also decides visibility, hiding
' entries whose label is "Adr" followed by a number.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace UserManagement

<System.Windows.Markup.ContentProperty("AddressValue")>
Public Class UserAddressItemControl

#Region "AddressValue"

#Region "EventHandler"

    Public Event AddressValueChanged(ByVal sender As Object)

#End Region

    ''' <summary>
    ''' Binds two-way by default with the PropertyChanged trigger, so every assignment to
    ''' AddressValue reaches the bound source at once; the callback then mirrors the value into the
    ''' combo box text.
    ''' </summary>
    Public Shared ReadOnly AddressValueProperty As DependencyProperty = DependencyProperty.Register("AddressValue", GetType(String), GetType(UserAddressItemControl), New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, New PropertyChangedCallback(AddressOf OnAddressValueChanged), Nothing, True, UpdateSourceTrigger.PropertyChanged))

    Public Property AddressValue As String
        Get
            Return GetValue(AddressValueProperty)
        End Get
        Set(ByVal value As String)
            SetValue(AddressValueProperty, value)
        End Set
    End Property

    Private Shared Sub OnAddressValueChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim control As UserAddressItemControl = TryCast(d, UserAddressItemControl)
        If control Is Nothing Then Return

        ' The shared focus handler is detached while the combo text is overwritten and then
        ' attached again, so one attachment from the constructor stays one.
        RemoveHandler control.LostFocus, AddressOf HandleLostFocus

        control.AddressCombo.Text = control.AddressValue

        AddHandler control.LostFocus, AddressOf HandleLostFocus
    End Sub

    Private Shared Sub HandleLostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim control As UserAddressItemControl = TryCast(sender, UserAddressItemControl)
        If control Is Nothing Then Return

        ' Copying only on a difference avoids a needless set, which would run
        ' OnAddressValueChanged and write the same text back into the combo box.
        If control.AddressValue <> control.AddressCombo.Text Then
            control.AddressValue = control.AddressCombo.Text
        End If
    End Sub

#End Region

#Region "Label"

    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(UserAddressItemControl), New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, New PropertyChangedCallback(AddressOf OnLabelChanged), Nothing, True, UpdateSourceTrigger.PropertyChanged))

    Public Property Label As String
        Get
            Return GetValue(LabelProperty)
        End Get
        Set(ByVal value As String)
            SetValue(LabelProperty, value)
        End Set
    End Property

    Private Shared Sub OnLabelChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim control As UserAddressItemControl = TryCast(d, UserAddressItemControl)
        If control Is Nothing Then Return

        ' Each label change also recomputes visibility below, so the label text and the hidden
        ' state always match.
        control.AddressLabel.Text = control.Label

        control.SetVisibility()
    End Sub

#End Region

#Region "DisableAddressValue"

    Public Shared ReadOnly DisableAddressValueProperty As DependencyProperty = DependencyProperty.Register("DisableAddressValue", GetType(Boolean), GetType(UserAddressItemControl), New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, New PropertyChangedCallback(AddressOf OnDisableAddressValueChanged), Nothing, True, UpdateSourceTrigger.PropertyChanged))

    Public Property DisableAddressValue As Boolean
        Get
            Return GetValue(DisableAddressValueProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(DisableAddressValueProperty, value)
        End Set
    End Property

    Private Shared Sub OnDisableAddressValueChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim control As UserAddressItemControl = TryCast(d, UserAddressItemControl)
        If control Is Nothing Then Return

        ' The combo box is editable only while DisableAddressValue is False; True makes it
        ' read-only for the user.
        control.AddressCombo.IsEnabled = Not (control.DisableAddressValue)
    End Sub

#End Region

#Region "General"

    Private Sub SetVisibility()
        ' A null or empty label leaves Visibility as it already was.
        If Not String.IsNullOrEmpty(Label) Then
            ' For example, "Adr 3" leaves "3" after the first three characters are cut and
            ' trimmed, so the control is hidden but keeps its layout space; "Address" leaves
            ' "ress", which is not numeric, so the control is visible.
            If Label.StartsWithIC("Adr") AndAlso Label.Substring(3).Trim.IsNumeric Then
                Visibility = Visibility.Hidden
            Else
                Visibility = Visibility.Visible
            End If
        End If
    End Sub

#End Region

#Region "AddressValueList"

    ''' <summary>
    ''' The default list is created once at registration and is shared by every instance that gets
    ''' no list of its own.
    ''' </summary>
    Public Shared ReadOnly AddressValueListProperty As DependencyProperty = DependencyProperty.Register("AddressValueList", GetType(List(Of String)), GetType(UserAddressItemControl), New FrameworkPropertyMetadata(New List(Of String), FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, New PropertyChangedCallback(AddressOf OnAddressValueListChanged), Nothing, True, UpdateSourceTrigger.PropertyChanged))

    Public Property AddressValueList As List(Of String)
        Get
            Return GetValue(AddressValueListProperty)
        End Get
        Set(ByVal value As List(Of String))
            SetValue(AddressValueListProperty, value)
        End Set
    End Property

    Private Shared Sub OnAddressValueListChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim control As UserAddressItemControl = TryCast(d, UserAddressItemControl)
        If control Is Nothing Then Return

        ' Only assigning a new list runs this callback; adding items to the same list instance
        ' does not.
        control.AddressCombo.ItemsSource = control.AddressValueList
    End Sub

#End Region

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        AddHandler Me.LostFocus, AddressOf HandleLostFocus

    End Sub
End Class
End Namespace
