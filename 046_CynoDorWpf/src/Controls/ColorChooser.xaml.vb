' A combo box filled with one MyColor entry per public property of the WPF Colors type, with the
' chosen value kept in a Color dependency property. The constructor points ItemsSource at Colors,
' whose first read builds the list by reflection. MyColor pairs a color name with its parsed Color
' and a brush for drawing it.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Controls
Public Class ColorChooser
    Inherits ComboBox

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ItemsSource = Colors
    End Sub

#End Region

#Region "Colors"
    Private _Colors As ObservableCollection(Of MyColor)
    Public ReadOnly Property Colors As ObservableCollection(Of MyColor)
        Get
            If _Colors Is Nothing Then
                _Colors = New ObservableCollection(Of MyColor)
                _ColorsView = DirectCast(CollectionViewSource.GetDefaultView(_Colors), CollectionView)
                For Each prop In GetType(Colors).GetProperties()
                    ' Each property name is parsed back into a Color by ColorConverter; the
                    ' reflected property's value is never read.
                    _Colors.Add(New MyColor With {.Name = prop.Name, .Foreground = CType(ColorConverter.ConvertFromString(prop.Name), Color)})
                Next
            End If

            Return _Colors
        End Get
    End Property

    Private _ColorsView As CollectionView

#End Region

#Region "Color"
    Public Shared ReadOnly ColorProperty As DependencyProperty = DependencyProperty.RegisterAttached("Color", GetType(Color), GetType(ColorChooser), New FrameworkPropertyMetadata(New Color()))

    Public Property Color As Color
        Get
            Return DirectCast(GetValue(ColorProperty), Color)
        End Get
        Set
            ' Only this wrapper moves the selection; bindings and direct SetValue calls on
            ' ColorProperty skip it.
            SelectedValue = Value
            SetValue(ColorProperty, Value)
        End Set
    End Property

#End Region

End Class

Public Class MyColor
    Public Sub New()
    End Sub

    Public Sub New(name As String)
        Me.Name = name
        Foreground = CType(ColorConverter.ConvertFromString(Me.Name), Color)
    End Sub

    Public Property Name As String

    Public Property Foreground As Color

    Public ReadOnly Property ForegroundBrush As Brush
        Get
            Return New SolidColorBrush(Foreground)
        End Get
    End Property
End Class

End Namespace
