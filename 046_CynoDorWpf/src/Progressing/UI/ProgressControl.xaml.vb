' Exposes Maximum, Value and ValueStyle as dependency properties so markup can bind to them, and
' copies each change into a ProgressControlModel that serves as the data context of the control's
' grid. Each registration supplies a shared callback, which casts the sender back to the control
' and forwards to an overridable instance method that updates the view model.
Imports System.Windows
Imports CynoDor.Wpf.Progressing.Viewmodel

Namespace Progressing.UI
Public Class ProgressControl

#Region "DependencyProperties"

    ''' <summary>
    ''' WPF calls the change callback only when the value actually changes, so on a fresh control
    ''' the view model keeps its own defaults until Maximum is set to something other than 0.
    ''' </summary>
    Public Shared ReadOnly MaximumProperty As DependencyProperty = _
            DependencyProperty.Register("Maximum", _
                                        GetType(Integer), _
                                        GetType(ProgressControl), _
                                        New PropertyMetadata(0, AddressOf ProgressControl.OnMaximumChanged))
    Public Property Maximum As Integer
        Get
            Return GetValue(MaximumProperty)
        End Get
        Set(value As Integer)
            SetValue(MaximumProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Change callbacks in property metadata are shared, so the instance is recovered from d; d is
    ''' always a ProgressControl or a subclass, because that is the registered owner type.
    ''' </summary>
    Private Shared Sub OnMaximumChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, ProgressControl).Maximum_Changed(e)
    End Sub


    Public Shared ReadOnly ValueProperty As DependencyProperty = _
            DependencyProperty.Register("Value", _
                                        GetType(Integer), _
                                        GetType(ProgressControl), _
                                        New PropertyMetadata(0, AddressOf ProgressControl.OnValueChanged))
    Public Property Value As Integer
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(value As Integer)
            SetValue(ValueProperty, value)
        End Set
    End Property
    Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, ProgressControl).Value_Changed(e)
    End Sub


    Public Shared ReadOnly ValueStyleProperty As DependencyProperty = _
            DependencyProperty.Register("ValueStyle", _
                                        GetType(ProgressValueStyle), _
                                        GetType(ProgressControl), _
                                        New PropertyMetadata(ProgressValueStyle.None, AddressOf ProgressControl.OnValueStyleChanged))
    Public Property ValueStyle As ProgressValueStyle
        Get
            Return GetValue(ValueStyleProperty)
        End Get
        Set(value As ProgressValueStyle)
            SetValue(ValueStyleProperty, value)
        End Set
    End Property
    Private Shared Sub OnValueStyleChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, ProgressControl).ValueStyle_Changed(e)
    End Sub


    Private _ViewModel As ProgressControlModel
    ''' <summary>
    ''' The view model is created on first access, so the DataContext set in the constructor and
    ''' every later change handler reach the same instance.
    ''' </summary>
    Public ReadOnly Property ViewModel As ProgressControlModel
        Get
            If IsNothing(_ViewModel) Then _ViewModel = New ProgressControlModel
            Return _ViewModel
        End Get
    End Property


    Private Sub Refresh()

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Reads the property rather than e.NewValue, which here hold the same value. A subclass that
    ''' overrides this must call the base method, or the view model stops tracking the control.
    ''' </summary>
    Protected Overridable Sub Maximum_Changed(e As DependencyPropertyChangedEventArgs)
        ViewModel.Maximum = Maximum

    End Sub

    Protected Overridable Sub Value_Changed(e As DependencyPropertyChangedEventArgs)
        ViewModel.Value = Value

        Refresh()
    End Sub

    Protected Overridable Sub ValueStyle_Changed(e As DependencyPropertyChangedEventArgs)
        ViewModel.ValueStyle = ValueStyle

    End Sub

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()

        ' Bindings inside MainGrid resolve against the view model, not against the control's own
        ' dependency properties.
        MainGrid.DataContext = ViewModel
    End Sub

#End Region

End Class
End Namespace
