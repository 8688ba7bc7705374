Namespace Progressing.ViewModel
''' <summary>
''' Holds progress state for binding and keeps ValueText in step with Value, Maximum and ValueStyle.
''' </summary>
Public Class ProgressControlModel
  Inherits SharedUI.ViewModel.ViewModelBase

#Region "Constructor"

  Public Sub New()
  End Sub

#End Region

#Region "Members"

  Private _valueStyle As ProgressValueStyle
  Private _maximum As Integer
  Private _value As Integer
  ''' <summary>
  ''' Stays Nothing until one of the three source setters runs, since the constructor sets nothing.
  ''' </summary>
  Private _valueText As String

#End Region

#Region "Properties"

  Public Property ValueStyle() As ProgressValueStyle
    Get
      Return _valueStyle
    End Get
    Set(ByVal value As ProgressValueStyle)
      _valueStyle = value
      RaisePropertyChanged("ValueStyle")
      ' The own change is raised first, then ValueText is rebuilt and raises its change.
      SetValueText()
    End Set
  End Property

  Public Property Maximum() As Integer
    Get
      Return _maximum
    End Get
    Set(ByVal value As Integer)
      _maximum = value
      RaisePropertyChanged("Maximum")
      SetValueText()
    End Set
  End Property

  Public Property Value() As Integer
    Get
      Return _value
    End Get
    Set(ByVal inValue As Integer)
      ' Every setter recomputes ValueText; a zero Maximum shows "0 %".
      _value = inValue
      ' Unlike the other setters, ValueText is rebuilt and announced before the Value change.
      SetValueText()
      RaisePropertyChanged("Value")
    End Set
  End Property

  Public Property ValueText() As String
    Get
      Return _valueText
    End Get
    Set(ByVal value As String)
      ' Can be set directly, but the next change to Value, Maximum or ValueStyle replaces it.
      _valueText = value
      RaisePropertyChanged("ValueText")
    End Set
  End Property

#End Region

#Region "Local Interface"

  Private Sub SetValueText()
    If ValueStyle = ProgressValueStyle.AbsoluteValue Then
      ' Example: Value 3, Maximum 10 shows "3/10".
      ValueText = Value.ToString + "/" + Maximum.ToString
    ElseIf ValueStyle = ProgressValueStyle.Percentage Then
      ' Example: Value 37, Maximum 80 gives 46.25, shown as "46 %". Flooring reaches 100 % only
      ' when Value reaches Maximum.
      Dim percentValue As Integer = If(Maximum = 0, 0, CInt(Math.Floor(Value / Maximum * 100)))
      ' Nothing clamps the result: Value 90 with Maximum 80 shows "112 %".
      ValueText = percentValue.ToString + " %"
    Else
      ' Any other style clears the text rather than leaving a stale one.
      ValueText = String.Empty
    End If
  End Sub

#End Region

End Class
End Namespace
