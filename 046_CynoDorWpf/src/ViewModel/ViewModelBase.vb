Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Media
Imports System.Xml.Serialization

Namespace ViewModel
''' <summary>
''' Base Class for all ViewModels
''' Implements INotifyPropertyChanged - Interface and offers a status text for the UI.
''' </summary>
Public MustInherit Class ViewModelBase
    Implements System.ComponentModel.INotifyPropertyChanged


#Region "Content Area"
#Region "MVVM"
#Region "INotifyPropertyChanged"
    ''' <summary>
    ''' Raised when a property on this object has a new value.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
    Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises this object's PropertyChanged event.
    ''' </summary>
    ''' <param name="propertyName">The property that has a new value.</param>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Raises this object's PropertyChanged event.
    ''' </summary>
    ''' <param name="expression">A Lambda expression representing the property that has a new value.</param>
    Public Sub RaisePropertyChanged(ByVal expression As Expression(Of Func(Of Object)))
        Dim propertyExpression As MemberExpression

        ' A property of value type, such as an Integer, is boxed to Object, so the body is a
        ' Convert node. The member access is its operand.
        If TypeOf (expression.Body) Is UnaryExpression Then
            propertyExpression = TryCast((TryCast(expression.Body, UnaryExpression)).Operand, MemberExpression)
        Else
            propertyExpression = TryCast(expression.Body, MemberExpression)
        End If

        If propertyExpression Is Nothing Then
            Throw New ArgumentException("'propertyExpression' should be a member expression")
        End If

        ' Only a member read directly off a constant, such as Me, gets past this check. A chained
        ' access like a.b.Prop throws here.
        Dim OwnerObject As ConstantExpression = TryCast(propertyExpression.Expression, ConstantExpression)

        If OwnerObject Is Nothing Then
            Throw New ArgumentException("'propertyExpression' body should be a constant expression")
        End If

        'Get the constant value from the expression
        Dim ConstantValue As Object = System.Linq.Expressions.Expression.Lambda(OwnerObject).Compile().DynamicInvoke()

        'Get the property name from the member expression
        Dim PropertyName As String = propertyExpression.Member.Name

        RaiseEvent PropertyChanged(ConstantValue, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Unwraps the expression the same way, but does not check the owner, so a chained access is
    ''' accepted. Only the last member name is returned.
    ''' </summary>
    Public Function GetPropertyName(ByVal expression As Expression(Of Func(Of Object))) As String
        Dim propertyExpression As MemberExpression

        If TypeOf (expression.Body) Is UnaryExpression Then
            propertyExpression = TryCast((TryCast(expression.Body, UnaryExpression)).Operand, MemberExpression)
        Else
            propertyExpression = TryCast(expression.Body, MemberExpression)
        End If

        If propertyExpression Is Nothing Then
            Throw New ArgumentException("'propertyExpression' should be a member expression")
        End If

        Return propertyExpression.Member.Name
    End Function

    ''' <summary>
    ''' Raises this object's PropertyChanged event. For every property
    ''' </summary>
    ''' <param name="expressions">Lambda expressions representing the properties that have a new value.</param>
    Public Sub RaisePropertyChanged(ByVal ParamArray expressions As Expression(Of Func(Of Object))())
        ' Raises one event per expression, in order. An invalid expression throws and skips the
        ' ones after it.
        For Each expression In expressions
            RaisePropertyChanged(expression)
        Next
    End Sub
#End Region

#End Region

#Region "IsInDesignMode"
    ''' <summary>
    ''' Returns whether the framework is currently in design mode.
    ''' </summary>
    Shared _isInDesignMode As Boolean?
    ''' <summary>
    ''' Read once from the default metadata of IsInDesignModeProperty for FrameworkElement. It is
    ''' then cached in a shared field for the rest of the process.
    ''' </summary>
    Public Shared ReadOnly Property IsInDesignModeStatic() As Boolean
        Get
            If Not _isInDesignMode.HasValue Then
                Dim DesignerProperty As DependencyProperty = DesignerProperties.IsInDesignModeProperty

                _isInDesignMode = CType(DependencyPropertyDescriptor.FromProperty(DesignerProperty, GetType(FrameworkElement)).Metadata.DefaultValue, Boolean)
            End If

            Return _isInDesignMode.Value
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the framework is currently in design mode.
    ''' </summary>
    Public ReadOnly Property IsInDesignMode() As Boolean
        Get
            Return IsInDesignModeStatic
        End Get
    End Property
#End Region

#Region "SetStatusText"
    <XmlIgnore()>
    <Browsable(False)>
    Public Property StatusText() As String
        Get
            Return _statusText
        End Get
        Private Set(value As String)
            _statusText = value
            ' The name must match the property name exactly, or bindings to it are not refreshed.
            RaisePropertyChanged("StatusText")
        End Set
    End Property
    <XmlIgnore()>
    <Browsable(False)>
    Private _statusText As String

    <XmlIgnore()>
    <Browsable(False)>
    Public Property StatusForeground() As Brush
        Get
            Return _statusForeground
        End Get
        Private Set(value As Brush)
            _statusForeground = value
            RaisePropertyChanged("StatusForeground")
        End Set
    End Property
    <XmlIgnore()>
    <Browsable(False)>
    Private _statusForeground As Brush


    Public Sub SetStatusText(txt As String)
        SetStatusText(txt, StatusTextTypeEnum.Normal)
    End Sub

    Public Enum StatusTextTypeEnum
        Normal
        Success
        [Error]
    End Enum

    ''' <summary>
    ''' Every call assigns a new brush. Normal, and any value outside the enum, falls back to black.
    ''' </summary>
    Public Sub SetStatusText(txt As String, typ As StatusTextTypeEnum)
        StatusText = txt
        Select Case typ
            Case StatusTextTypeEnum.Success
                StatusForeground = New SolidColorBrush(Colors.Green)
            Case StatusTextTypeEnum.Error
                StatusForeground = New SolidColorBrush(Colors.Red)

            Case Else
                StatusForeground = New SolidColorBrush(Colors.Black)
        End Select
    End Sub
#End Region

#Region "Associated Object/View"
    Private _Owner As DependencyObject
    ''' <summary>
    ''' Plain storage with no change notification.
    ''' </summary>
    Public Overridable Property Owner As System.Windows.DependencyObject
        Get
            Return _Owner
        End Get
        Set(value As DependencyObject)
            _Owner = value
        End Set
    End Property
#End Region
#End Region

End Class
End Namespace
