Imports CynoDor.SharedUI.ViewModel

Namespace Progressing.ViewModel

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' ProgressLevelModel is an viewModel class representing a progressbar levelmodel.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class ProgressLevelModel

        Inherits ViewModelBase

#Region "Private Members"

        Private _Description As String
        Private _MaxValue As Integer
        Private _Value As Integer
        Private _ValueStyle As ProgressValueStyle
        Private _IsVisible As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Both values go through the property setters, so change notifications are raised. Value
        ''' starts at 0 and IsVisible at False.
        ''' </summary>
        Public Sub New(ByVal maxValue As Integer, ByVal description As String)

            'Store data
            Me.Description = description
            Me.Maximum = maxValue

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The names passed to RaisePropertyChanged must match the property names, because
        ''' ProgressLevel.xaml binds by name.
        ''' </summary>
        Public Property Description() As String

            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
                'we raise the Description Propertyvaluechanged event to inform the UI, that the
                'value has been changed
                Me.RaisePropertyChanged("Description")
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the max value.
        ''' </summary>
        Public Property Maximum() As Integer

            Get
                Return _MaxValue
            End Get
            Set(ByVal value As Integer)

                _MaxValue = value

                'Eventchanged mechanism to inform the UI
                Me.RaisePropertyChanged("Maximum")

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the value.
        ''' </summary>
        Public Property Value() As Integer

            Get
                Return _Value
            End Get
            Set(ByVal value As Integer)

                ' Value is not limited to 0..Maximum here. The bound WPF ProgressBar coerces only
                ' what it displays.
                _Value = value

                'NotifyPropertyChanged
                Me.RaisePropertyChanged("Value")

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the value style.
        ''' </summary>
        Public Property ValueStyle() As ProgressValueStyle

            Get
                Return _ValueStyle
            End Get
            Set(ByVal value As ProgressValueStyle)
                ' ProgressLevel.xaml binds a DataTrigger to ValueStyle by name.
                _ValueStyle = value

                'NotifyPropertyChanged
                Me.RaisePropertyChanged("ValueStyle")

            End Set
        End Property

        Public Property IsVisible() As Boolean

            Get
                Return _IsVisible
            End Get
            Set(ByVal value As Boolean)
                _IsVisible = value

                'NotifyPropertyChanged
                Me.RaisePropertyChanged("IsVisible")

            End Set
        End Property

#End Region

    End Class

End Namespace
