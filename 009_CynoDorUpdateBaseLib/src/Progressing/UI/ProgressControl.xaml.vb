Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.ComponentModel

Imports CynoDor.UpdateBaseLib.Progressing.ViewModel


Namespace Progressing.UI
''' <summary>
''' WPF user control that copies its three dependency properties one way into a
''' ProgressControlModel, which the inner MainGrid displays; nothing in this class writes view model
''' changes back into the properties.
''' </summary>
Public Class ProgressControl
    Inherits UserControl

    ''' <summary>
    ''' Each property change is copied into the view model by its callback. Callbacks run only when
    ''' the value actually changes.
    ''' </summary>
    Public Shared ReadOnly MaximumProperty As DependencyProperty =
        DependencyProperty.Register("Maximum", GetType(Integer), GetType(ProgressControl),
            New PropertyMetadata(0, New PropertyChangedCallback(AddressOf OnMaximumChanged)))

    ''' <summary>
    ''' No coerce callback ties Value to Maximum, so Value 150 with Maximum 100 reaches the view
    ''' model unchanged.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty =
        DependencyProperty.Register("Value", GetType(Integer), GetType(ProgressControl),
            New PropertyMetadata(0, New PropertyChangedCallback(AddressOf OnValueChanged)))

    ''' <summary>
    ''' Because the callbacks fire only on change, setting a property to its default (0, 0, or
    ''' ProgressValueStyle.None) on a fresh control never reaches the view model, which then keeps
    ''' its own initial values.
    ''' </summary>
    Public Shared ReadOnly ValueStyleProperty As DependencyProperty =
        DependencyProperty.Register("ValueStyle", GetType(ProgressValueStyle), GetType(ProgressControl),
            New PropertyMetadata(ProgressValueStyle.None, New PropertyChangedCallback(AddressOf OnValueStyleChanged)))

    ''' <summary>
    ''' Read only through ViewModel so the lazy creation applies.
    ''' </summary>
    Private _viewModel As ProgressControlModel

#Region " Konstruktor "
    Public Sub New()
        ' This must run before MainGrid is touched, since the loaded XAML creates that element and
        ' it is Nothing until then.
        Me.InitializeComponent()
        ' The inner grid binds to the view model, so the control's own DataContext stays inherited
        ' for bindings set on Maximum, Value and ValueStyle from outside.
        Me.MainGrid.DataContext = Me.ViewModel
    End Sub
#End Region

#Region " Properties "
    Public Property Maximum() As Integer
        Get
            Return CType(Me.GetValue(ProgressControl.MaximumProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(ProgressControl.MaximumProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' WPF needs a shared callback, so it casts the sender back to its instance; the cast holds
    ''' because the property is registered only on ProgressControl and its subclasses.
    ''' </summary>
    Private Shared Sub OnMaximumChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ProgressControl).Maximum_Changed(e)
    End Sub

    Public Property Value() As Integer
        Get
            Return CType(Me.GetValue(ProgressControl.ValueProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(ProgressControl.ValueProperty, value)
        End Set
    End Property

    Private Shared Sub OnValueChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ProgressControl).Value_Changed(e)
    End Sub

    Public Property ValueStyle() As ProgressValueStyle
        Get
            Return CType(Me.GetValue(ProgressControl.ValueStyleProperty), ProgressValueStyle)
        End Get
        Set(ByVal value As ProgressValueStyle)
            Me.SetValue(ProgressControl.ValueStyleProperty, value)
        End Set
    End Property

    Private Shared Sub OnValueStyleChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ProgressControl).ValueStyle_Changed(e)
    End Sub

    ''' <summary>
    ''' Created on first access, which is the constructor, so it is never Nothing afterwards.
    ''' </summary>
    Public ReadOnly Property ViewModel As ProgressControlModel
        Get
            If IsNothing(_viewModel) Then
                _viewModel = New ProgressControlModel
            End If
            Return _viewModel
        End Get
    End Property
#End Region

#Region " Methoden "
    Private Sub Refresh()
    End Sub
#End Region

#Region "    Change Methoden"

    ''' <summary>
    ''' Overridable hooks: an override that skips the base call stops the view model from seeing the
    ''' change. Inside the callback, Me.Maximum already equals e.NewValue.
    ''' </summary>
    Protected Overridable Sub Maximum_Changed(ByVal e As DependencyPropertyChangedEventArgs)
        ViewModel.Maximum = Me.Maximum
    End Sub

    Protected Overridable Sub Value_Changed(ByVal e As DependencyPropertyChangedEventArgs)
        ' Only a Value change is followed by Refresh; Maximum and ValueStyle changes are not.
        ViewModel.Value = Me.Value
        Refresh()
    End Sub

    Protected Overridable Sub ValueStyle_Changed(ByVal e As DependencyPropertyChangedEventArgs)
        ViewModel.ValueStyle = Me.ValueStyle
    End Sub

#End Region
End Class
End Namespace
