' Holds one progress bar's value and maximum and keeps ValueText, the caption, in step with them.
' Each change of ValueStyle, Maximum or Value rebuilds the text and raises change notifications
' for the properties involved.
Imports CynoDor.Wpf.ViewModel

Namespace Progressing.Viewmodel
Public Class ProgressControlModel
    Inherits ViewModelBase

#Region "Fields"

    Private _ValueStyle As ProgressValueStyle
    Private _Maximum As Integer
    Private _Value As Integer
    Private _ValueText As String

#End Region

#Region "Public Properties"

    Public Property ValueStyle() As ProgressValueStyle
        Get
            Return _ValueStyle
        End Get
        Set(ByVal value As ProgressValueStyle)
            _ValueStyle = value
            RaisePropertyChanged("ValueStyle")
            SetValueText()
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal value As Integer)
            _Maximum = value
            RaisePropertyChanged("Maximum")
            SetValueText()
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal value As Integer)
            _Value = value
            ' The caption is rebuilt before Value is announced, so listeners see ValueText change
            ' first.
            SetValueText()
            RaisePropertyChanged("Value")
        End Set
    End Property

    Public Property ValueText() As String
        Get
            Return _ValueText
        End Get
        Set(ByVal value As String)
            _ValueText = value
            RaisePropertyChanged("ValueText")
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Example: Value 3 and Maximum 8 give "3/8" as an absolute value, or 37.5 floored to "37 %" as
    ''' a percentage. Maximum 0 yields "0 %" instead of dividing by zero, and any other style clears
    ''' the caption.
    ''' </summary>
    Private Sub SetValueText()
        If ValueStyle = ProgressValueStyle.AbsoluteValue Then
            ValueText = Value.ToString & "/" & Maximum.ToString
        ElseIf ValueStyle = ProgressValueStyle.Percentage Then
            Dim percent As Double = If(Maximum = 0, 0.0, Value / Maximum * 100)
            Dim wholePercent As Integer = CInt(Math.Floor(percent))
            ValueText = wholePercent.ToString & " %"
        Else
            ValueText = String.Empty
        End If
    End Sub

#End Region

End Class
End Namespace
