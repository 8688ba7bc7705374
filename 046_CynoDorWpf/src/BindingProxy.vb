Imports System.Windows

''' <summary>
''' Proxy class to bind some properties (like DataGridColumn.Visibility)
''' to a View Model (see comments: http://www.codeproject.com/Articles/27526/WPF-ItemsControl-as-DataGrid-Control)
''' </summary>
''' <seealso cref="System.Windows.Freezable" />
Public Class BindingProxy : Inherits Freezable
    ''' <summary>
    ''' Freezable requires this override to create new instances, for example when the proxy is
    ''' cloned.
    ''' </summary>
    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New BindingProxy()
    End Function

    ''' <summary>
    ''' As a Freezable placed in Resources, the proxy inherits the DataContext. Elements outside the
    ''' visual tree, such as DataGridColumn, can then bind to Data through StaticResource.
    ''' </summary>
    Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.Register("Data", GetType(Object), GetType(BindingProxy), New UIPropertyMetadata(Nothing))

    Public Property Data() As Object
        Get
            Return GetValue(DataProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(DataProperty, value)
        End Set
    End Property
End Class
