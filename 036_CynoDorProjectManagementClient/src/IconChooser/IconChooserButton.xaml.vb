' A user control that keeps an icon ID as a two-way bindable string and, when its button is
' clicked, opens IconChooserWindow modally with the current ID and writes the user's pick back.
' The window holds "no icon" as "-1", and this control turns that back into Nothing, so a bound
' source receives Nothing rather than "-1".
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.Fehler

Namespace IconChooser
  Partial Public Class IconChooserButton
    Inherits UserControl


    Public Sub New()
      Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' The metadata arguments set a default of "", two-way binding by default, OnIconIDChanged as
    ''' the change callback, no coercion, animation prohibited, and a source update on every change.
    ''' </summary>
    Public Shared ReadOnly IconIDProperty As DependencyProperty = DependencyProperty.Register("IconID", GetType(String), GetType(IconChooserButton), New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, New PropertyChangedCallback(AddressOf OnIconIDChanged), Nothing, True, System.Windows.Data.UpdateSourceTrigger.PropertyChanged))
    Public Property IconID As String
      Get
        Return GetValue(IconIDProperty)
      End Get
      Set(value As String)
        MyBase.SetValue(IconIDProperty, value)
      End Set
    End Property

    ''' <summary>
    ''' Image and ToolTipText use the same metadata as IconID but have no change callback.
    ''' </summary>
    Public Shared ReadOnly ImageProperty As DependencyProperty = DependencyProperty.Register("Image", GetType(String), GetType(IconChooserButton), New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Nothing, Nothing, True, System.Windows.Data.UpdateSourceTrigger.PropertyChanged))
    Public Property Image As String
      Get
        Return GetValue(ImageProperty)
      End Get
      Set(value As String)
        MyBase.SetValue(ImageProperty, value)
      End Set
    End Property

    Public Shared ReadOnly ToolTipTextProperty As DependencyProperty = DependencyProperty.Register("ToolTipText", GetType(String), GetType(IconChooserButton), New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Nothing, Nothing, True, System.Windows.Data.UpdateSourceTrigger.PropertyChanged))
    Public Property ToolTipText As String
      Get
        Return GetValue(ToolTipTextProperty)
      End Get
      Set(value As String)
        MyBase.SetValue(ToolTipTextProperty, value)
      End Set
    End Property

    Private Shared Sub OnIconIDChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
    End Sub

    Private Sub ImageButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
      Try
        Dim iconChooserDialog As New IconChooserWindow(IconID)
        ' Setting the host window as owner keeps the modal dialog above that window.
        iconChooserDialog.Owner = Window.GetWindow(Me)
        ' ShowDialog returns a nullable Boolean that is False when the window closes without
        ' DialogResult being set, so IconID then keeps its value.
        If iconChooserDialog.ShowDialog() = True Then
          IconID = If(iconChooserDialog.IconID <> "-1",
                      iconChooserDialog.IconID,
                      Nothing)
        End If
      Catch ex As Exception
        ' Exceptions are passed to Message.Show and do not escape the click handler.
        Message.Show(ex)
      End Try
    End Sub


  End Class
End Namespace
